using System;
using System.ComponentModel;

namespace Telerik.Reporting.Utilities
{
    internal static class Utils
    {
        /// <summary>
        /// Simple values that fit in one data column: primitives, enums, strings, decimals, dates,
        /// time spans, GUIDs, byte arrays and their Nullable forms.
        /// </summary>
        public static bool IsBindableType(Type type)
        {
            type = GetUnderlyingType(type);
            return type.IsPrimitive || type.IsEnum
                || type == typeof(string) || type == typeof(decimal) || type == typeof(DateTime)
                || type == typeof(TimeSpan) || type == typeof(Guid) || type == typeof(byte[]);
        }

        /// <summary>
        /// The value type of a Nullable, otherwise the type itself.
        /// </summary>
        public static Type GetUnderlyingType(Type type)
        {
            return Nullable.GetUnderlyingType(type) ?? type;
        }
    }

    internal static class PropertyDescriptorFinder
    {
        /// <summary>
        /// Null when the item has no such property; defaultValue when its value is null.
        /// </summary>
        public static object GetPropertyValue(object item, string name, object defaultValue)
        {
            PropertyDescriptor property = TypeDescriptor.GetProperties(item).Find(name, false);
            if (null == property)
            {
                return null;
            }
            return property.GetValue(item) ?? defaultValue;
        }
    }
}

/*
 * Holds the fixed message texts and one formatted message for errors raised while binding report
 * data.
 */
using System;

namespace Telerik.Reporting.Data
{
    /// <summary>
    /// Messages of the errors that data binding throws.
    /// </summary>
    internal static class SRErrors
    {
        public const string DataSourceNoBindableProperties = "The data source items have no bindable properties.";
        public const string DataSourceNoDataMember = "The data member was not found in the data source.";
        public const string DataSourceNoDataMemberList = "The data member does not resolve to a list.";

        /// <summary>
        /// The type comes first in the text, e.g. property "Size" on typeof(string) gives "The data
        /// item of type 'System.String' has no property named 'Size'."
        /// </summary>
        public static string DataItemNoProperty(string propertyName, Type itemType)
        {
            return string.Format("The data item of type '{0}' has no property named '{1}'.", itemType, propertyName);
        }
    }
}

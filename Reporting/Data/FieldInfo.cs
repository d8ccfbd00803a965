/*
 * Describes one field of a grouping request: the source column name, an optional alias, an
 * optional aggregate name and a sort order, either set directly or parsed from text such as
 * "sum(Amount) Total".
 */
namespace Telerik.Reporting.Data
{
    using System;

    internal class FieldInfo
    {
        private string fieldName = string.Empty;
        public string FieldName
        {
            get
            {
                return fieldName;
            }
            set
            {
                fieldName = value;
            }
        }

        /// <summary>
        /// FieldAlias falls back to FieldName while the alias is empty, so it is never empty unless
        /// the name is.
        /// </summary>
        private string fieldAlias = string.Empty;
        public string FieldAlias
        {
            get
            {
                if (!string.IsNullOrEmpty(fieldAlias))
                {
                    return fieldAlias;
                }
                return fieldName;
            }
            set
            {
                fieldAlias = value;
            }
        }

        private string aggregate = string.Empty;
        public string Aggregate
        {
            get
            {
                return aggregate;
            }
            set
            {
                aggregate = value;
            }
        }

        private string sortOrder = string.Empty;
        public string SortOrder
        {
            get
            {
                return sortOrder;
            }
            set
            {
                sortOrder = value;
            }
        }

        /// <summary>
        /// Defaults the sort order to Asc, whereas the parameterless constructor and Parse leave it
        /// empty.
        /// </summary>
        public FieldInfo(string fieldName)
            : this(fieldName, "Asc")
        {
        }

        public FieldInfo(string fieldName, string sortOrder)
        {
            this.fieldName = fieldName;
            this.sortOrder = sortOrder;
        }

        public FieldInfo()
        {
        }

        /// <summary>
        /// Copies the stored fields rather than the getters, so an empty alias stays empty in the
        /// copy.
        /// </summary>
        public FieldInfo(FieldInfo fieldInfo)
        {
            Init(fieldInfo);
        }

        private void Init(FieldInfo fieldInfo)
        {
            fieldName = fieldInfo.fieldName;
            fieldAlias = fieldInfo.fieldAlias;
            aggregate = fieldInfo.aggregate;
            sortOrder = fieldInfo.sortOrder;
        }

        public static FieldInfo Parse(string s)
        {
            FieldInfo fieldInfo = new FieldInfo();
            // Example: "sum(Amount) Total" splits into "sum(Amount)" and "Total", giving aggregate
            // sum, name Amount and alias Total. Without an alias the result is "sumofAmount", or
            // just the name when there is no aggregate.
            string[] parts = s.Trim().Split(' ');
            string[] tokens = parts[0].Split('(');
            switch (tokens.Length)
            {
                case 1:
                    fieldInfo.fieldName = tokens[0];
                    break;
                case 2:
                    fieldInfo.aggregate = tokens[0].ToLower();
                    fieldInfo.fieldName = tokens[1].Split(')')[0];
                    break;
                // More than one opening parenthesis, e.g. "a(b(c)", is rejected; text after the
                // closing parenthesis is dropped.
                default:
                    throw new ArgumentException("Invalid field definition: " + s, "field");
            }
            // Only exactly two space-separated parts set an alias; a third part or a double space
            // leaves it unset, and the default alias is used.
            if (parts.Length == 2)
            {
                fieldInfo.fieldAlias = parts[1];
            }
            if (string.IsNullOrEmpty(fieldInfo.fieldAlias))
            {
                if (string.IsNullOrEmpty(fieldInfo.aggregate))
                {
                    fieldInfo.fieldAlias = fieldInfo.fieldName;
                }
                else
                {
                    fieldInfo.fieldAlias = fieldInfo.aggregate + "of" + fieldInfo.fieldName;
                }
            }
            return fieldInfo;
        }
    }
}

/*
 * Plain value holders for how a group's rows are grouped and sorted, which Group keeps in lists
 * and exposes through IGroup. Each expression takes its field name in the constructor and offers
 * no way to change it later; the name is stored as given, without a null check.
 */
namespace Telerik.Reporting.Data
{
    public enum SortOrder
    {
        Asc,
        Desc
    }

    /// <summary>
    /// The field whose equal values make one group.
    /// </summary>
    public class GroupExpression
    {
        private string fieldName;

        public GroupExpression(string fieldName)
        {
            this.fieldName = fieldName;
        }

        public string FieldName
        {
            get { return this.fieldName; }
        }
    }

    public class SortExpression
    {
        private string fieldName;
        private SortOrder sortOrder;

        /// <summary>
        /// Chains to the two-argument constructor with SortOrder.Asc, so new SortExpression("Name")
        /// sorts ascending.
        /// </summary>
        public SortExpression(string fieldName)
            : this(fieldName, SortOrder.Asc)
        {
        }

        public SortExpression(string fieldName, SortOrder sortOrder)
        {
            this.fieldName = fieldName;
            this.sortOrder = sortOrder;
        }

        public string FieldName
        {
            get { return this.fieldName; }
        }

        public SortOrder SortOrder
        {
            get { return this.sortOrder; }
        }
    }

    /// <summary>
    /// A group's filter; grouping does not apply filters yet.
    /// </summary>
    public class FilterExpression
    {
    }
}

/*
 * Key-capable DataSourceTable that DataSetHelper fills with one row per group.
 */
namespace Telerik.Reporting.Data
{
    internal class GroupTable : DataSourceTable
    {
        #region Constructors

        public GroupTable()
            : this(string.Empty)
        {
        }

        public GroupTable(string tableName)
            : base(tableName)
        {
        }

        #endregion
    }
}

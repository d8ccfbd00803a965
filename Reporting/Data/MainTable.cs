/*
 * Key-capable DataSourceTable that DataTableFromEnumerable fills from an enumerable's items.
 */
namespace Telerik.Reporting.Data
{
    internal class MainTable : DataSourceTable
    {
        #region Constructors

        public MainTable()
            : this(string.Empty)
        {
        }

        public MainTable(string tableName)
            : base(tableName)
        {
        }

        #endregion
    }
}

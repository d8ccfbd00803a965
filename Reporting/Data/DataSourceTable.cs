/*
 * Base DataTable for the grouped and main tables, adding an integer auto-increment key column
 * named after the table.
 */
using System.Data;

namespace Telerik.Reporting.Data
{
    internal abstract class DataSourceTable : DataTable
    {
        protected DataSourceTable()
            : this(string.Empty)
        {
        }

        protected DataSourceTable(string tableName)
            : base(tableName)
        {
        }

        public string IdColumnName
        {
            get
            {
                return string.Format("{0}_ID", TableName);
            }
        }

        /// <summary>
        /// Adds TableName_ID, e.g. Orders_ID, as the only primary key column; a second call throws
        /// on the duplicate column name.
        /// </summary>
        public DataColumn SetPrimaryKey()
        {
            DataColumn column = new DataColumn(IdColumnName, typeof(int));
            column.AutoIncrement = true;
            column.Unique = true;
            this.Columns.Add(column);

            PrimaryKey = new DataColumn[] { column };

            return column;
        }
    }
}

/*
 * Builds a grouped DataTable from a source DataTable, in the manner of SELECT ... GROUP BY.
 * SelectGroupByInto first copies the group-by fields into the field and sort lists. It then
 * creates one destination column per field, sorts the source's DefaultView and walks it, starting
 * a new destination row whenever the group-by values change from the previous row. Each source row
 * is folded into the current group row by the named aggregate function or, without one, by copying
 * its value. With a primary key enabled, the destination gets an auto-increment ID column and the
 * source gets a matching column linking each row to its group.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Text;
using Telerik.Reporting.Utilities;

namespace Telerik.Reporting.Data
{
    internal class DataSetHelper
    {
        #region Static Data

        /// <summary>
        /// Shared by all instances and keyed by lowercase names, matching the lowercasing in
        /// FieldInfo.Parse; each function object is a single instance reused for every field and
        /// every group.
        /// </summary>
        static Hashtable aggregateFunctions;
        static DataSetHelper()
        {
            aggregateFunctions = new Hashtable();
            aggregateFunctions.Add( "last", new LastFunction() );
            aggregateFunctions.Add( "first", new FirstFunction() );
            aggregateFunctions.Add( "count", new CountFunction() );
            aggregateFunctions.Add( "sum", new SumFunction() );
            aggregateFunctions.Add( "min", new MinFunction() );
            aggregateFunctions.Add( "max", new MaxFunction() );
        }

        /// <summary>
        /// Returns null for a name with no entry, which includes the empty string a FieldInfo holds
        /// when no aggregate is given; callers treat null as plain copying of the value.
        /// </summary>
        private static IAggregateFunction FindAggregateFunction( string name )
        {
            return aggregateFunctions[ name ] as IAggregateFunction;
        }

        private static bool ContainsAggregateFunction( string name )
        {
            return ( null != FindAggregateFunction( name ) );
        }

        #endregion

        /// <summary>
        /// Chooses between Comparer and CaseInsensitiveComparer in ColumnEqual, so it decides
        /// whether string keys differing only in case fall into one group.
        /// </summary>
        private bool caseSensitive;

        #region Constructors
        public DataSetHelper(bool caseSensitive)
            : this(caseSensitive, true)
        {
        }

        /// <summary>
        /// When true, CreateGroupByTable adds an ID key to the result and a matching column to the
        /// source table, and each source row then receives its group's ID.
        /// </summary>
        private bool addPrimaryKey = true;
        public DataSetHelper(bool caseSensitive, bool addPrimaryKey)
        {
            this.caseSensitive = caseSensitive;
            this.addPrimaryKey = addPrimaryKey;
        }
        #endregion

        public GroupTable SelectGroupByInto(string tableName, DataTable sourceTable, GroupInfo groupInfo)
        {
            return SelectGroupByInto(tableName, sourceTable, groupInfo.FieldList, groupInfo.GroupByList, groupInfo.SortList);
        }

        /// <summary>
        /// The three collections are changed in place by PropagateGroupByFields, so the group-by
        /// fields remain in the caller's lists afterwards. The count check comes after propagation,
        /// so a non-empty group-by list alone satisfies it.
        /// </summary>
        public GroupTable SelectGroupByInto(string tableName, DataTable sourceTable, FieldInfoCollection fieldList, FieldInfoCollection groupByList, FieldInfoCollection sortList)
        {
            PropagateGroupByFields(fieldList, groupByList, sortList);

            if (fieldList.Count < 1)
            {
                throw new ArgumentException("You must specify at least one field in the field list.");
            }

            GroupTable tableGroupBy = CreateGroupByTable(tableName, sourceTable, fieldList);
            InsertGroupByInto(tableGroupBy, sourceTable, fieldList, groupByList, sortList);

            return tableGroupBy;
        }

        private GroupTable CreateGroupByTable(string tableName, DataTable sourceTable, FieldInfoCollection fieldList)
        {
            GroupTable destTable = new GroupTable(tableName);
            foreach (FieldInfo fieldInfo in fieldList)
            {
                // Every field must name an existing source column, aggregated or not; an unknown
                // name throws here before any row is written.
                DataColumn sourceColumn = sourceTable.Columns[fieldInfo.FieldName];
                if (null == sourceColumn)
                {
                    throw new InvalidOperationException("GroupBy expression without field name");
                }
                Type destColumnType = null;
                string destColumnExpression = null;
                // The column type comes from the aggregate's ReturnType when it has one (count
                // gives int), otherwise from the source column; only non-aggregated fields also
                // take over the source column's Expression.
                IAggregateFunction aggregateFunction = FindAggregateFunction(fieldInfo.Aggregate);
                if (null != aggregateFunction)
                {
                    if (null != aggregateFunction.ReturnType)
                    {
                        destColumnType = aggregateFunction.ReturnType;
                    }
                    else
                    {
                        if (null != sourceColumn)
                        {
                            destColumnType = sourceColumn.DataType;
                        }
                    }
                }
                else
                {
                    if (null != sourceColumn)
                    {
                        destColumnType = sourceColumn.DataType;
                        destColumnExpression = sourceColumn.Expression;
                    }
                }

                // Columns are named by FieldAlias, so two fields with the same alias make Add
                // throw a DuplicateNameException.
                destTable.Columns.Add(fieldInfo.FieldAlias, destColumnType, destColumnExpression);
            }

            if (addPrimaryKey)
            {
                // SetPrimaryKey names the key column after the table, e.g. Orders_ID for a table
                // named Orders; the source gets a column of the same name and type to receive each
                // row's group ID.
                DataColumn column = destTable.SetPrimaryKey();
                sourceTable.Columns.Add(column.ColumnName, column.DataType);
            }

            return destTable;
        }

        private static string GetIdColumnName(DataTable dataTable)
        {
            // Same format as DataSourceTable.IdColumnName, so InsertGroupByInto finds the column
            // that SetPrimaryKey created.
            return string.Format("{0}_ID", dataTable.TableName);
        }

        private void InsertGroupByInto(DataTable destTable, DataTable sourceTable, FieldInfoCollection fieldList, FieldInfoCollection groupByList, FieldInfoCollection sortList)
        {
            DataView sourceView = sourceTable.DefaultView;
            // Groups are runs of adjacent rows in this view, so only this sort brings equal
            // group-by values together; PropagateGroupByFields has appended the group-by fields to
            // the sort list. An empty list gives an empty Sort, which keeps the table's own row
            // order.
            sourceView.Sort = BuildSortExpression(sortList);

            DataRowView lastSourceRow = null;
            DataRow destRow = null;
            int rowCount = 0;

            string idColumnName = string.Empty;
            if (addPrimaryKey)
            {
                idColumnName = GetIdColumnName(destTable);
            }

            // Example with group-by Country on sorted rows DE, DE, US: the first row starts group
            // 1 with rowCount 1, the second joins it with rowCount 2, and the third starts group 2
            // and resets the count to 1.
            foreach (DataRowView sourceRow in sourceView)
            {
                bool sameGroup = false;
                if (null != lastSourceRow)
                {
                    sameGroup = IsSameGroup(sourceRow, lastSourceRow, groupByList);
                }

                if (!sameGroup)
                {
                    // a new group has been reached
                    // create a new row in the destination table
                    destRow = destTable.NewRow();
                    // The new row joins the table before its first source row is folded in, and
                    // its auto-increment key is read from it for every source row of the group.
                    destTable.Rows.Add(destRow);
                    rowCount = 0;
                }

                // calculate values against the group row
                rowCount++;
                if (!string.IsNullOrEmpty(idColumnName))
                {
                    // Links each source row to its group row through the shared ID column that
                    // CreateGroupByTable added to both tables.
                    sourceRow[idColumnName] = destRow[idColumnName];
                }
                // rowCount is 1 for the first row of a group, which FirstFunction relies on, and
                // equals the group size after the last row, which is the value CountFunction
                // leaves behind.
                CalculateAggregates(sourceRow, destRow, rowCount, fieldList);

                lastSourceRow = sourceRow;
            }
        }

        private bool IsSameGroup(DataRowView sourceRow, DataRowView lastSourceRow, FieldInfoCollection fieldList)
        {
            // An empty group-by list makes every row match the previous one, so the whole view
            // becomes a single group row.
            foreach (FieldInfo fieldInfo in fieldList)
            {
                if (!ColumnEqual(lastSourceRow[fieldInfo.FieldName], sourceRow[fieldInfo.FieldName]))
                {
                    return false;
                }
            }

            return true;
        }

        private void CalculateAggregates(DataRowView sourceRow, DataRow destRow, int rowCount, FieldInfoCollection fieldList)
        {
            foreach (FieldInfo fieldInfo in fieldList)
            {
                string columnName = fieldInfo.FieldName;
                string columnAlias = fieldInfo.FieldAlias;

                // A new group row holds DBNull in its columns, and that is the destValue an
                // aggregate sees for the group's first source row.
                IAggregateFunction aggregateFunction = FindAggregateFunction(fieldInfo.Aggregate);

                if (null != aggregateFunction)
                {
                    // this field has an associated aggregate
                    destRow[columnAlias] = aggregateFunction.Evaluate(sourceRow[columnName], destRow[columnAlias], rowCount);
                }
                else
                {
                    // copy the value; every row of the group overwrites it, so the last one stays
                    destRow[columnAlias] = sourceRow[columnName];
                }
            }
        }

        private bool ColumnEqual(object obj1, object obj2)
        {
            // Two DBNull values count as equal, so rows with missing keys are grouped together;
            // DBNull against any other value starts a different group.
            if (obj1 is System.DBNull && obj2 is System.DBNull)
            {
                return true;
            }

            if (obj1 is System.DBNull || obj2 is System.DBNull)
            {
                return false;
            }

            // A comparer is used only when one value's type is an instance of the other's;
            // otherwise Equals decides, so an int 1 and a long 1 are not equal and split the
            // group.
            if (obj1.GetType().IsInstanceOfType(obj2) || obj2.GetType().IsInstanceOfType(obj1))
            {
                if (caseSensitive)
                {
                    return Comparer.Default.Compare(obj1, obj2) == 0;
                }
                else
                {
                    // CaseInsensitiveComparer treats strings that differ only in case as equal,
                    // e.g. "abc" and "ABC" give 0; other types compare as they would with
                    // Comparer.Default.
                    return CaseInsensitiveComparer.Default.Compare(obj1, obj2) == 0;
                }
            }

            return obj1.Equals(obj2);
        }

        private static string BuildSortExpression(FieldInfoCollection fieldInfoList)
        {
            // Example: fields Country with Asc and City with Desc give "Country Asc,City Desc"; a
            // field with an empty SortOrder adds its name alone.
            StringBuilder sortExpression = new StringBuilder();
            foreach (FieldInfo fieldInfo in fieldInfoList)
            {
                if (sortExpression.Length > 0)
                    sortExpression.Append(",");
                sortExpression.Append(fieldInfo.FieldName);
                if (!string.IsNullOrEmpty(fieldInfo.SortOrder))
                {
                    sortExpression.Append(" " + fieldInfo.SortOrder);
                }
            }
            return sortExpression.ToString();
        }

        //Used to ensure that these fields appear in the result as well as they are mandatory in order
        //for the GroupBy expression to work
        private void PropagateGroupByFields(FieldInfoCollection fieldList, FieldInfoCollection groupByList, FieldInfoCollection sortList)
        {
            for (int i = 0; i < groupByList.Count; i++)
            {
                FieldInfo fieldInfo = groupByList[i];
                // Contains matches on name, alias, aggregate and sort order together, so a group
                // field parsed with an empty sort order is appended even when the sort list
                // already holds it as Asc or Desc. Copies are added, so the lists share no
                // FieldInfo objects.
                if (!fieldList.Contains(fieldInfo))
                {
                    fieldList.Add(new FieldInfo(fieldInfo));
                }
                if (!sortList.Contains(fieldInfo))
                {
                    sortList.Add(new FieldInfo(fieldInfo));
                }
            }
        }
    }
}

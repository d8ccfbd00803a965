using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using Telerik.Reporting.Data;

namespace Telerik.Reporting.Processing
{
    /// <summary>
    /// Binds a report definition to its data. The result is a copy of the definition whose Groups
    /// hold one group instance per group of rows, each with a bound header and footer and either
    /// subgroups or one bound detail per row. The definition itself is left unchanged.
    /// </summary>
    internal static class ReportProcessor
    {
        public static Report Process(Report definition)
        {
            Report report = (Report)definition.DeepClone(true);
            report.Groups = new List<Group>();
            DetailSection detail = (DetailSection)definition.Items.FindItem(typeof(DetailSection));

            IEnumerable data = DataSourceHelper.ResolveDataSource(definition.DataSource, definition.DataMember);
            if (null == data)
            {
                // No data: the detail prints once, as designed.
                Group group = new Group();
                if (null != detail)
                {
                    group.Details.Add((DetailSection)detail.DeepClone(true));
                }
                report.Groups.Add(group);
                return report;
            }

            DataTable table = new DataTableFromEnumerable(data, false).GetDataTable();
            if (0 == definition.Groups.Count)
            {
                Group group = new Group();
                AddDetails(group, table.Rows, detail);
                report.Groups.Add(group);
            }
            else
            {
                report.Groups.AddRange(GroupRows(definition.Groups, 0, table, detail));
            }
            return report;
        }

        /// <summary>
        /// Makes the instances of one group level from the given rows, outermost level first.
        /// </summary>
        private static List<Group> GroupRows(List<Group> levels, int level, DataTable rows, DetailSection detail)
        {
            Group definition = levels[level];
            GroupTable groupTable = new DataSetHelper(false).SelectGroupByInto("Group" + level, rows, GroupInfo.FromGroup(definition));
            string idColumnName = groupTable.IdColumnName;

            // The rows of each group, by the group's ID, in the order the grouping sorted them.
            Dictionary<object, DataTable> rowsById = new Dictionary<object, DataTable>();
            foreach (DataRowView row in rows.DefaultView)
            {
                DataTable groupRows;
                if (!rowsById.TryGetValue(row[idColumnName], out groupRows))
                {
                    groupRows = rows.Clone();
                    rowsById.Add(row[idColumnName], groupRows);
                }
                groupRows.ImportRow(row.Row);
            }

            List<Group> instances = new List<Group>();
            foreach (DataRow groupRow in groupTable.Rows)
            {
                Group instance = new Group();
                instance.GroupHeader = (GroupHeaderSection)Bind(definition.GroupHeader, groupRow);
                instance.GroupFooter = (GroupFooterSection)Bind(definition.GroupFooter, groupRow);
                DataTable groupRows = rowsById[groupRow[idColumnName]];
                if (level + 1 < levels.Count)
                {
                    instance.SubGroups.AddRange(GroupRows(levels, level + 1, groupRows, detail));
                }
                else
                {
                    AddDetails(instance, groupRows.Rows, detail);
                }
                instances.Add(instance);
            }
            return instances;
        }

        private static void AddDetails(Group group, DataRowCollection rows, DetailSection detail)
        {
            if (null != detail)
            {
                foreach (DataRow row in rows)
                {
                    group.Details.Add((DetailSection)Bind(detail, row));
                }
            }
        }

        /// <summary>
        /// A copy of the section whose text boxes with a DataField show that field of the row,
        /// through their Format; DBNull gives empty text.
        /// </summary>
        private static ReportSectionBase Bind(ReportSectionBase section, DataRow row)
        {
            if (null == section)
            {
                return null;
            }
            ReportSectionBase clone = (ReportSectionBase)section.DeepClone(true);
            foreach (ReportItemBase item in clone.Items)
            {
                TextBox textBox = item as TextBox;
                if (null != textBox && !string.IsNullOrEmpty(textBox.DataField))
                {
                    object value = row[FieldInfo.Parse(textBox.DataField).FieldAlias];
                    string format = string.IsNullOrEmpty(textBox.Format) ? "{0}" : textBox.Format;
                    textBox.Text = (value is DBNull) ? string.Empty : string.Format(format, value);
                }
            }
            return clone;
        }
    }
}

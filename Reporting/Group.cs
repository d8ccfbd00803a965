/*
 * Holds one group level of a report: header and footer sections, the grouping, sorting and filter
 * expressions that IGroup exposes, and lists of nested subgroups and detail sections. The
 * collections are created with the object and exposed without setters, so they are never null and
 * callers fill them in place. GetDataFields gathers the fields that the header and footer text
 * boxes show.
 */
using System.Collections.Generic;
using Telerik.Reporting.Data;

namespace Telerik.Reporting
{
    /// <summary>
    /// A group level of a report definition or, once the report is processed, one group of rows
    /// with its bound header, footer and either subgroups or details.
    /// </summary>
    public class Group : IGroup
    {
        private GroupHeaderSection groupHeader;
        private GroupFooterSection groupFooter;
        private List<GroupExpression> grouping = new List<GroupExpression>();
        private List<SortExpression> sorting = new List<SortExpression>();
        private List<FilterExpression> filters = new List<FilterExpression>();
        private List<Group> subGroups = new List<Group>();
        private List<DetailSection> details = new List<DetailSection>();

        public GroupHeaderSection GroupHeader
        {
            get { return this.groupHeader; }
            set { this.groupHeader = value; }
        }

        public GroupFooterSection GroupFooter
        {
            get { return this.groupFooter; }
            set { this.groupFooter = value; }
        }

        public List<GroupExpression> Grouping
        {
            get { return this.grouping; }
        }

        public List<SortExpression> Sorting
        {
            get { return this.sorting; }
        }

        public List<FilterExpression> Filters
        {
            get { return this.filters; }
        }

        public List<Group> SubGroups
        {
            get { return this.subGroups; }
        }

        public List<DetailSection> Details
        {
            get { return this.details; }
        }

        /// <summary>
        /// The distinct DataFields of the text boxes in the header and footer.
        /// </summary>
        public ICollection<string> GetDataFields()
        {
            // A List keeps first-seen order while Contains prevents duplicates; e.g. header boxes
            // Name and Total plus a footer box Total give [Name, Total].
            List<string> dataFields = new List<string>();
            foreach (ReportSectionBase section in new ReportSectionBase[] { this.groupHeader, this.groupFooter })
            {
                // Header or footer may be unset; the array still holds both slots, so nulls are
                // skipped here.
                if (null == section)
                {
                    continue;
                }
                // Only the section's direct items are read; items of other types and text boxes
                // with a null or empty DataField are ignored.
                foreach (ReportItemBase item in section.Items)
                {
                    TextBox textBox = item as TextBox;
                    if (null != textBox && !string.IsNullOrEmpty(textBox.DataField) && !dataFields.Contains(textBox.DataField))
                    {
                        dataFields.Add(textBox.DataField);
                    }
                }
            }
            return dataFields;
        }
    }
}

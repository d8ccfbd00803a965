/*
 * Defines the report definition with its page settings, group levels and data binding, plus the
 * page number and count its NewPage event passes. ReportProcessor works on a clone and swaps
 * Groups through the internal setter for bound group instances, so on a processed report the list
 * holds instances rather than level definitions.
 */
using System;
using System.Collections.Generic;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting
{
    public class PageEventArgs : EventArgs
    {
        private int pageNumber;
        private int pageCount;

        /// <summary>
        /// Both values are stored as given and exposed read-only.
        /// </summary>
        public PageEventArgs(int pageNumber, int pageCount)
        {
            this.pageNumber = pageNumber;
            this.pageCount = pageCount;
        }

        public int PageNumber
        {
            get { return this.pageNumber; }
        }

        public int PageCount
        {
            get { return this.pageCount; }
        }
    }

    /// <summary>
    /// A report definition: its sections are its items, and its groups and data source say how
    /// the detail is repeated.
    /// </summary>
    public class Report : ReportItemBase
    {
        private PageSettings pageSettings = new PageSettings();
        private List<Group> groups = new List<Group>();
        private object dataSource;
        /// <summary>
        /// It starts empty rather than null.
        /// </summary>
        private string dataMember = string.Empty;

        public event EventHandler<PageEventArgs> NewPage;

        public PageSettings PageSettings
        {
            get { return this.pageSettings; }
        }

        /// <summary>
        /// The group levels, outermost first.
        /// </summary>
        public List<Group> Groups
        {
            get { return this.groups; }
            // Only code in this assembly can replace the list, but any caller can change the list
            // the getter returns.
            internal set { this.groups = value; }
        }

        public object DataSource
        {
            get { return this.dataSource; }
            set { this.dataSource = value; }
        }

        public string DataMember
        {
            get { return this.dataMember; }
            set { this.dataMember = value; }
        }

        internal void RaiseNewPage(PageEventArgs e)
        {
            // The delegate is copied first so that a handler removed on another thread between the
            // check and the call cannot cause a null reference.
            EventHandler<PageEventArgs> handler = this.NewPage;
            if (null != handler)
            {
                handler(this, e);
            }
        }
    }
}

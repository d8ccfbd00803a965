/*
 * Declares the page-break flags, the group keep-together modes and the section types of a report,
 * all built on ReportItemBase, so each section also carries a name, style, visibility and child
 * items. Each class only stores its settings with their defaults and lays out nothing itself; the
 * pagination tests show how a report processor reads these values.
 */
using System;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting
{
    /// <summary>
    /// The values combine as bits: BeforeAndAfter equals 3, so a check such as (value &amp;
    /// PageBreak.Before) != 0 holds for both Before and BeforeAndAfter.
    /// </summary>
    [Flags]
    public enum PageBreak
    {
        None = 0,
        Before = 1,
        After = 2,
        BeforeAndAfter = Before | After
    }

    /// <summary>
    /// Only one mode applies per group header. With WholeGroup the header and its details move to
    /// the next page together instead of splitting: a 40 report header plus a 20+30+30 group on a
    /// page of 100 pushes the whole group over.
    /// </summary>
    public enum GroupKeepTogether
    {
        None,
        TopHeader,
        FirstDetail,
        WholeGroup
    }

    /// <summary>
    /// A horizontal band of the report that holds items.
    /// </summary>
    public class ReportSectionBase : ReportItemBase
    {
        /// <summary>
        /// Starts at zero by zero, so a section whose size is never set has no width or height.
        /// </summary>
        private SizeU size = new SizeU(Unit.Zero, Unit.Zero);

        public ReportSectionBase()
        {
        }

        public SizeU Size
        {
            get { return this.size; }
            set { this.size = value; }
        }

        public Unit Width
        {
            get { return this.size.Width; }
            set { this.size.Width = value; }
        }

        /// <summary>
        /// Has no setter, so the height changes only when a whole new Size is assigned, while Width
        /// can be set on its own.
        /// </summary>
        public Unit Height
        {
            get { return this.size.Height; }
        }
    }

    public class ReportSection : ReportSectionBase
    {
        private PageBreak pageBreak = PageBreak.None;
        /// <summary>
        /// Defaults to true for every report section.
        /// </summary>
        private bool keepTogether = true;

        public PageBreak PageBreak
        {
            get { return this.pageBreak; }
            set { this.pageBreak = value; }
        }

        public bool KeepTogether
        {
            get { return this.keepTogether; }
            set { this.keepTogether = value; }
        }
    }

    public class PageSection : ReportSectionBase
    {
        /// <summary>
        /// Both default to true. Clearing PrintOnFirstPage drops the page section from page one,
        /// and clearing PrintOnLastPage drops it from the final page.
        /// </summary>
        private bool printOnFirstPage = true;
        private bool printOnLastPage = true;

        public bool PrintOnFirstPage
        {
            get { return this.printOnFirstPage; }
            set { this.printOnFirstPage = value; }
        }

        public bool PrintOnLastPage
        {
            get { return this.printOnLastPage; }
            set { this.printOnLastPage = value; }
        }
    }

    public class PageHeaderSection : PageSection
    {
    }

    public class PageFooterSection : PageSection
    {
    }

    public class ReportHeaderSection : ReportSection
    {
    }

    public class ReportFooterSection : ReportSection
    {
    }

    public class DetailSection : ReportSection
    {
        /// <summary>
        /// One column with no gap unless changed.
        /// </summary>
        private int columnCount = 1;
        private Unit columnSpacing = Unit.Zero;

        public int ColumnCount
        {
            get { return this.columnCount; }
            set { this.columnCount = value; }
        }

        public Unit ColumnSpacing
        {
            get { return this.columnSpacing; }
            set { this.columnSpacing = value; }
        }
    }

    public class GroupSection : ReportSection
    {
        /// <summary>
        /// Off by default. When set, the group section is printed again on each page the group
        /// spans.
        /// </summary>
        private bool printOnEveryPage;

        public bool PrintOnEveryPage
        {
            get { return this.printOnEveryPage; }
            set { this.printOnEveryPage = value; }
        }
    }

    public class GroupHeaderSection : GroupSection
    {
        private GroupKeepTogether groupKeepTogether = GroupKeepTogether.None;

        public GroupKeepTogether GroupKeepTogether
        {
            get { return this.groupKeepTogether; }
            set { this.groupKeepTogether = value; }
        }
    }

    public class GroupFooterSection : GroupSection
    {
    }
}

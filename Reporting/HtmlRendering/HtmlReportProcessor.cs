/*
 * Lays out a report's sections as a list of HTML pages and returns one page or a combined range of
 * pages. Reading Pages builds the list on first use: the first page takes the report header, the
 * group tree is walked while the free page height is tracked, and the report footer closes the
 * last page. Each page then gets its events and its own clones of the page header and footer.
 * Every break goes through NewPage, which closes the page with repeated footers and opens the next
 * with repeated headers of the groups held open in parentGroups.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Web.UI;
using Telerik.Reporting;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.HtmlRendering
{
    internal class HtmlReportProcessor 
    {
        #region Keys

        /// <summary>
        /// Key names for entries in the hashtable taken from the device info; Pages stores the
        /// built page list there under Pages.
        /// </summary>
        private class Keys
        {
            public const string Pages = "Pages";
            public const string RenderingContext = "RenderingContext";
        }

        #endregion
        #region Fields

        protected Report report;
        private ReportPageCollection pages;
        /// <summary>
        /// Stack of the groups being rendered, outermost first; RenderItemGroup pushes a group on
        /// entry and pops it on exit, and page breaks repeat these groups' headers and footers.
        /// </summary>
        List<ItemGroup> parentGroups = new List<ItemGroup>();
        private Hashtable renderingContext;
        /// <summary>
        /// needsFooters is set while a leaf group's details are rendered and cleared after each
        /// top-level group; needsHeaders becomes true once the first section is placed.
        /// </summary>
        private bool needsFooters = false;
        private bool needsHeaders = false;
        /// <summary>
        /// isNewPage stays true from NewPage until a section is added, so back-to-back break
        /// requests make only one page; needsNewPage holds a pending After break until the next
        /// visible section arrives.
        /// </summary>
        private bool isNewPage = false;
        private bool needsNewPage = false;
        private PageHeaderSection pageHeader;
        private PageFooterSection pageFooter;
        private ReportHeaderSection reportHeaderSection;
        private ReportFooterSection reportFooterSection;
        /// <summary>
        /// Pixels left on the current page during the group walk, passed by reference and refreshed
        /// after each placed section.
        /// </summary>
        private int currentPageHeight = 0;
        private HtmlPage currentPage = null;

        #endregion

        #region Constructors
        
        /// <summary>
        /// When the device info has no context hashtable the processor still works, but Pages is
        /// not stored for reuse; a value that is not a Hashtable fails the cast.
        /// </summary>
        public HtmlReportProcessor(Report report, HtmlRenderingContext htmlContext)
        {
            this.report = report;
            this.renderingContext = (Hashtable)htmlContext.DeviceInfo[Keys.RenderingContext];
        }
        
        #endregion

        #region Methods

        #region Page Creation

        /// <summary>
        /// Appends straight to the pages field, so it works only after Pages has created the
        /// collection.
        /// </summary>
        private HtmlPage CreateEmptyPage()
        {
            HtmlPage page = new HtmlPage(this.report.PageSettings, this.report.Style);
            pages.Add(page);
            return page;
        }

        /// <summary>
        /// Runs as a page starts: adds, outermost group first, a fresh clone of each open group's
        /// every-page header, skipping groups already fully rendered.
        /// </summary>
        private void AddHeaderSections()
        {
            foreach (ItemGroup itemGroup in parentGroups)
            {
                if (null != itemGroup.HeaderSection && itemGroup.HeaderSection.PrintOnEveryPage)
                {
                    if (!itemGroup.GroupIsRendered)
                    {
                        this.currentPage.AddSection((GroupHeaderSection)itemGroup.HeaderSection.DeepClone(true));
                    }
                }
            }
        }

        /// <summary>
        /// Runs before a page is left: walks the open groups from innermost to outermost, so
        /// repeated footers nest in reverse of the headers, and adds clones only for groups that
        /// have already shown a detail.
        /// </summary>
        private void AddFooterSections()
        {
            for (int index = this.parentGroups.Count; index > 0; index--)
            {
                ItemGroup itemGroup = this.parentGroups[index - 1];
                if (null != itemGroup.FooterSection && itemGroup.FooterSection.PrintOnEveryPage)
                {
                    if (itemGroup.HasAtLeastOneItemRendered)
                    {
                        this.currentPage.AddSection((GroupFooterSection)itemGroup.FooterSection.DeepClone(true));
                    }
                }
            }
        }

        /// <summary>
        /// Page carrying the report's page header and footer when they exist; every page after the
        /// first is made this way.
        /// </summary>
        private HtmlPage CreateCommonPage()
        {
            HtmlPage page = CreateEmptyPage();
            if (null != PageHeader)
                page.PageHeader = PageHeader;
            if (null != PageFooter)
                page.PageFooter = PageFooter;
            return page;
        }

        /// <summary>
        /// Used for the first page, where the PrintOnFirstPage flags decide whether the page header
        /// and footer are attached.
        /// </summary>
        private HtmlPage CreatePageWithOptions(bool header, bool footer)
        {
            HtmlPage page = CreateEmptyPage();
            if (header && null != PageHeader)
            {
                page.PageHeader = PageHeader;
            }
            if (footer && null != pageFooter)
            {
                page.PageFooter = PageFooter;
            }

            return page;
        }
        #endregion // Page Creation

        #region Item Grouping

        /// <summary>
        /// Mirrors a report group as an ItemGroup tree: a group with subgroups gets one child per
        /// subgroup, and only a group without subgroups takes its detail sections.
        /// </summary>
        private ItemGroup CreateItemGroupsRecursive(Group reportGroup)
        {
            ItemGroup itemGroup = new ItemGroup();
            itemGroup.HeaderSection = reportGroup.GroupHeader;
            itemGroup.FooterSection = reportGroup.GroupFooter;
            
            if (reportGroup.SubGroups.Count > 0)
            {
                foreach (Group subGroup in reportGroup.SubGroups)
                {
                    itemGroup.Add(CreateItemGroupsRecursive(subGroup));
                }
            }
            else
            {
                foreach (DetailSection detail in reportGroup.Details)
                {
                    itemGroup.Add(detail);
                }
            }

            return itemGroup;
        }

        /// <summary>
        /// One tree per top-level report group, kept in report order.
        /// </summary>
        private List<ItemGroup> CreateItemGroups()
        {
            List<ItemGroup> itemGroups = new List<ItemGroup>();

            foreach (Group reportGroup in this.report.Groups)
            {
                itemGroups.Add(CreateItemGroupsRecursive(reportGroup));
            }

            return itemGroups;
        }
        #endregion // Item Grouping

        #region Process Sections

        /// <summary>
        /// Found among the report items on first read and cached; a null result is not cached, so
        /// each read searches again. The other three section properties work the same way.
        /// </summary>
        PageHeaderSection PageHeader
        {
            get
            {
                if (null == pageHeader)
                {
                    pageHeader = (PageHeaderSection)this.report.Items.FindItem(typeof(PageHeaderSection));
                }
                return pageHeader;
            }
            set
            {
                pageHeader = value;
            }
        }

        PageFooterSection PageFooter
        {
            get
            {
                if (null == pageFooter)
                {
                    pageFooter = (PageFooterSection)this.report.Items.FindItem(typeof(PageFooterSection));
                }
                return pageFooter;
            }
            set
            {
                pageFooter = value;
            }
        }

        ReportHeaderSection ReportHeader
        {
            get
            {
                if (null == reportHeaderSection)
                {
                    reportHeaderSection = (ReportHeaderSection)this.report.Items.FindItem(typeof(ReportHeaderSection));
                }

                return reportHeaderSection;
            }
            set
            {
                reportHeaderSection = value;
            }
        }

        ReportFooterSection ReportFooter
        {
            get
            {
                if (null == reportFooterSection)
                {
                    reportFooterSection = (ReportFooterSection)this.report.Items.FindItem(typeof(ReportFooterSection));
                }
                return reportFooterSection;
            }
            set
            {
                reportFooterSection = value;
            }
        }

        /// <summary>
        /// Repeated group footers are added only while a leaf group's details are in progress.
        /// </summary>
        private void EndPage()
        {
            if (this.needsFooters)
            {
                AddFooterSections();
            }
        }

        private void StartPage()
        {
            if (this.needsHeaders)
            {
                AddHeaderSections();
            }
        }

        /// <summary>
        /// Closes the current page, opens a common page and repeats open headers; the isNewPage
        /// guard turns a second call made before any section is added into a no-op, so no blank
        /// page appears.
        /// </summary>
        private void NewPage()
        {
            if (!this.isNewPage)
            {
                this.EndPage();
                this.currentPage = this.CreateCommonPage();
                this.StartPage();
                this.isNewPage = true;
            }
        }

        /// <summary>
        /// Places one section under its PageBreak rule, then refreshes remainingHeight from the
        /// page. Null or hidden sections change nothing, not even a pending break. Example: with
        /// 100 pixels left, a 150-pixel section with PageBreak.None starts a new page first, while
        /// a 60-pixel one goes on the current page.
        /// </summary>
        private void AddSectionSafe(ReportSection section, ref int remainingHeight)
        {
            if (null != section && section.Visible)
            {
                // Honors an After break left by the previously placed section before this one goes
                // down.
                if (this.needsNewPage)
                {
                    NewPage();
                    this.needsNewPage = false;
                }
                switch (section.PageBreak)
                {
                    case PageBreak.None:
                        if (section.Height.Pixels > remainingHeight)
                        {
                            NewPage();
                        }
                        this.currentPage.AddSection(section);
                        break;
                    case PageBreak.Before:
                        NewPage();
                        this.currentPage.AddSection(section);
                        break;
                    case PageBreak.After:
                        if (section.Height.Pixels > remainingHeight) NewPage();
                        this.currentPage.AddSection(section);
                        // The break is deferred, so a page is opened only if another visible
                        // section follows.
                        this.needsNewPage = true;
                        break;
                    case PageBreak.BeforeAndAfter:
                        NewPage();
                        this.currentPage.AddSection(section);
                        this.needsNewPage = true;
                        break;
                }

                // From here on, breaks repeat open group headers; clearing isNewPage lets the next
                // break create a page again.
                this.needsHeaders = true;
                remainingHeight = this.currentPage.AvailableHeight.Pixels;
                this.isNewPage = false;
            }
        }

        /// <summary>
        /// Renders one group depth-first: a break if the group asks for one, then its header, then
        /// its details or its subgroups, then its footer. The group stays in parentGroups
        /// meanwhile, so breaks inside it repeat its header and footer.
        /// </summary>
        private void RenderItemGroup(ItemGroup groupToRender, ref int remainingPageHeight)
        {
            if (groupToRender.NeedsNewPage(remainingPageHeight))
            {
                this.NewPage();
            }
            this.AddSectionSafe(groupToRender.HeaderSection, ref remainingPageHeight);
            this.parentGroups.Add(groupToRender);

            if (groupToRender.HasDetails)
            {
                this.needsFooters = true;
                for (int i = 0; i < groupToRender.Details.Count; i++)
                {
                    DetailSection detailToRender = groupToRender.Details[i];
                    this.AddSectionSafe(detailToRender, ref remainingPageHeight);
                    // Marks every open ancestor as having output, which turns on its repeated
                    // footer at later breaks.
                    foreach (ItemGroup itemGroup in this.parentGroups)
                    {
                        itemGroup.HasAtLeastOneItemRendered = true;
                    }
                }
                // Once set, AddHeaderSections stops repeating this group's header.
                groupToRender.GroupIsRendered = true;
            }
            else
            {
                // Resyncs with the page before descending, since placing the header may have
                // opened a new page.
                remainingPageHeight = this.currentPage.AvailableHeight.Pixels;
                foreach (ItemGroup itemGroup in groupToRender.Groups)
                {
                    RenderItemGroup(itemGroup, ref remainingPageHeight);
                }
                groupToRender.GroupIsRendered = true;
            }

            this.AddSectionSafe(groupToRender.FooterSection, ref remainingPageHeight);
            this.parentGroups.Remove(groupToRender);
        }

        /// <summary>
        /// The page header and footer on the first page follow PrintOnFirstPage. A visible report
        /// header is added without a height check, and PageBreak.After on it starts a common page
        /// at once.
        /// </summary>
        private void ProcessFirstPage()
        {
            bool printHeader = null != PageHeader && PageHeader.PrintOnFirstPage;
            bool printFooter = null != PageFooter && PageFooter.PrintOnFirstPage;

            // Create the first page
            this.currentPage = CreatePageWithOptions(printHeader, printFooter);

            if (null != ReportHeader && ReportHeader.Visible)
            {
                // Uses the field, which the ReportHeader read in the condition has just filled.
                this.currentPage.AddSection(this.reportHeaderSection);
                if (this.reportHeaderSection.PageBreak == PageBreak.After)
                {
                    this.currentPage = CreateCommonPage();
                }
            }
        }

        /// <summary>
        /// Starts the group walk from the first page's free height with an empty group stack.
        /// </summary>
        private void ProcessMiddlePages()
        {
            currentPageHeight = currentPage.AvailableHeight.Pixels;

            List<ItemGroup> itemGroups = CreateItemGroups();

            parentGroups = new List<ItemGroup>();

            needsFooters = false;
            foreach (ItemGroup reportGroup in itemGroups)
            {
                RenderItemGroup(reportGroup, ref currentPageHeight);
                // Cleared after each top-level group, so the next tree's breaks add no footers
                // until its own details start.
                needsFooters = false;
            }
        }

        /// <summary>
        /// The report footer goes through the usual break logic. The page header and footer on the
        /// last page then follow the "print on last page" flags, with or without a report footer.
        /// </summary>
        private void ProcessLastPage()
        {
            if (null != currentPage)
            {
               if (null != ReportFooter && ReportFooter.Visible)
                {
                    // The footer is measured against the current page's own available height.
                    int remainingPageHeight = currentPage.AvailableHeight.Pixels;
                    AddSectionSafe(ReportFooter, ref remainingPageHeight);
                }
                bool printHeader = null != PageHeader && PageHeader.PrintOnLastPage;
                bool printFooter = null != PageFooter && PageFooter.PrintOnLastPage;

                // These flags override whatever the last page had, removing the header or footer
                // when its flag is off.
                currentPage.PageFooter = printFooter ? PageFooter : null;
                currentPage.PageHeader = printHeader ? PageHeader : null;
            }
        }

        /// <summary>
        /// Numbers pages from 1 and passes the total with each NewPage event; each page that keeps
        /// a header or footer gets a new clone of it before its pre-render runs.
        /// </summary>
        private void RaiseEvents()
        {
            int pageNumber = 1;
            foreach (HtmlPage page in pages)
            {
                this.report.RaiseNewPage(new Telerik.Reporting.PageEventArgs(pageNumber++, pages.Count));

                if (null != page.PageHeader)
                {
                    page.PageHeader = (PageHeaderSection)PageHeader.DeepClone(true);
                }
                if (null != page.PageFooter)
                {
                    page.PageFooter = (PageFooterSection)PageFooter.DeepClone(true);
                }
                page.RaisePreRender();
            }
        }

        /// <summary>
        /// Clearing first keeps a rebuild from appending to old pages; the three steps run in this
        /// order because each continues from currentPage.
        /// </summary>
        private void ProcessReportPages()
        {
            this.pages.Clear();

            this.ProcessFirstPage();
            this.ProcessMiddlePages();
            this.ProcessLastPage();
        }

        #endregion // Process Sections

        #endregion // Methods

        #region Properties

        /// <summary>
        /// Builds the pages on first read. The collection is first looked up in the rendering
        /// context and stored there when new, so processors sharing a context share pages; layout
        /// and events run whenever the collection is empty.
        /// </summary>
        public ReportPageCollection Pages
        {
            get
            {
                if (null == this.pages)
                {
                    if(null != renderingContext)
                        this.pages = renderingContext[Keys.Pages] as ReportPageCollection;

                    if (null == this.pages)
                    {
                        this.pages = new ReportPageCollection();

                        if(null != renderingContext)
                            renderingContext[Keys.Pages] = this.pages;
                    }
                }
                if (0 == this.pages.Count)
                {
                    this.ProcessReportPages();
                    this.RaiseEvents();
                }

                return this.pages;
            }
        }
        #endregion

        /// <summary>
        /// Page numbers are 1-based. Equal positive bounds return that stored page itself;
        /// otherwise a new page is composed, and 0 to 0 means every page. Example: 2 to 3 gives
        /// page 2's header, sections and footer, a PageBreakSection, then page 3's, with no break
        /// after the last.
        /// </summary>
        public HtmlPage ProcessPages(int startPage, int endPage)
        {
            HtmlPage finalPage = null;
            if (startPage > 0 && startPage == endPage)
            {
                finalPage = (HtmlPage)Pages[startPage - 1];
            }
            else
            {
                finalPage = new HtmlPage(this.report.PageSettings, this.report.Style);

                int pageCount = this.Pages.Count;

                if (startPage == 0 && 0 == endPage)
                {
                    startPage = 1;
                    endPage = pageCount;
                }

                for (int pageNumber = startPage; pageNumber <= endPage; pageNumber++)
                {
                    HtmlPage page = (HtmlPage)Pages[pageNumber - 1];
                    if (null != page)
                    {
                        if (null != page.PageHeader)
                        {
                            finalPage.AddSection(page.PageHeader);
                        }

                        foreach (ReportSectionBase section in page.Sections)
                        {
                            finalPage.AddSection(section);
                        }

                        if (null != page.PageFooter)
                        {
                            finalPage.AddSection(page.PageFooter);
                        }

                        if (pageNumber < endPage)
                        {
                            finalPage.AddSection(new PageBreakSection());
                        }
                    }
                }
            }

            return finalPage;
        }
    }
}

/*
 * Rendering root for a whole report. It starts at the origin with unbounded size, is finished once
 * every child is, and never asks for page breaks itself. In the vertical measurement pass it
 * re-flows groups whose headers or footers repeat on every page. CalculateRepeatingGroups walks
 * nested groups, stacks visible items from the page top, reserves room for repeated sections and
 * pushes items or whole groups that do not fit to the next page. It collects Adjustments, which
 * are then applied through RestoreAndAdjust. When rendering, it raises the source report's NewPage
 * event and draws the page header and footer according to page number and count.
 */
using System;

using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.ImageRendering
{
    internal class Report : RenderingItemContainer
    {
        /// <summary>
        /// Set by RenderingItemCollection.FillReport and kept outside the body items. They are laid
        /// out again for each page.
        /// </summary>
        private PageSection pageHeader;
        private PageSection pageFooter;

        internal PageSection PageHeader
        {
            get { return pageHeader; }
            set { pageHeader = value; }
        }
        internal PageSection PageFooter
        {
            get
            {
                return pageFooter;
            }
            set { pageFooter = value; }
        }


        internal Report(ReportItemBase source, RenderingItem parent, CompositionBase composition)
            : base(source, parent, composition)
        {
            Measurements.Left = 0;
            Measurements.Top = 0;
            // Maximum size, so the root's own bounds do not limit its children. Page limits come
            // from the composition's current top and bottom.
            Measurements.Width = float.MaxValue;
            Measurements.Height = float.MaxValue;
        }

        internal override bool Done
        {
            get
            {
                // Done only when every child reports Done. With no children it is done at once.
                for (int i = 0; i < items.Count; i++)
                {
                    if (!items[i].Done)
                        return false;

                }
                return true;
            }
        }

        internal override bool ShouldPageBreakAtStart
        {
            get { return false; }
        }

        internal override bool ShouldPageBreakAtEnd
        {
            get { return false; }
        }

        protected override Adjustments CalculateItemMeasurement(
            CompositionBase.Orientation orientation,
             float childrenMaximumDistance,
            ItemState savedState,
            Adjustments adjustments)
        {
            // When adjustments were passed in, no new ones are computed here and null is returned.
            if (null != adjustments)
                return null;
            if (CompositionBase.Orientation.Vertical == orientation)
            {
                // Recomputes only when some group on the current page has a visible repeating
                // header or footer. The walk starts at the page top and is limited by the page
                // body bottom.
                if (HasRepeatingGroupHeaderFooterOnPage(this))
                {
                    bool moveToNextPage;
                    float currentLimit = composition.CurrentBottom;
                    Adjustments repeatingAdjustments =
                        CalculateRepeatingGroups(this, composition.CurrentTop, ref currentLimit, out moveToNextPage);
                    // An empty result leaves the layout as is (null). Otherwise the saved state
                    // and the collected adjustments go to RestoreAndAdjust.
                    if (null != repeatingAdjustments && repeatingAdjustments.Count > 0)
                    {
                        return RestoreAndAdjust(savedState, repeatingAdjustments, orientation);
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Depth-first search through nested groups. The limit is reset to the page bottom for each
        /// group, because GetRepeatingHeaderFooterOnPage lowers it by the footer height.
        /// </summary>
        private bool HasRepeatingGroupHeaderFooterOnPage(RenderingItemContainer parentItem)
        {
            float bottom = 0;
            foreach (RenderingItem item in parentItem)
            {
                if (item is Group)
                {
                    bottom = composition.CurrentBottom;
                    RenderingItem header;
                    RenderingItem footer;
                    if (GetRepeatingHeaderFooterOnPage((Group)item, composition.CurrentTop, ref bottom, out header, out footer))
                    {
                        return true;
                    }
                    if (HasRepeatingGroupHeaderFooterOnPage((Group)item))
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Walks parentItem's children, from top (where content may start on this page) down to
        /// bottom (the usable limit), collecting adjustments. On return, bottom holds the last
        /// item's limit: that is after footer reservation, or the start top when something was
        /// pushed. moveToNextPage asks the caller to push the enclosing group instead. This happens
        /// when the group that did not fit is the first group met in a parent group.
        /// </summary>
        private Adjustments CalculateRepeatingGroups(RenderingItemContainer parentItem, float top, ref float bottom, out bool moveToNextPage)
        {
            moveToNextPage = false;
            Adjustments calculatedAdjustments = new Adjustments();
            RenderingItem prev = null;
            int groupsCount = 0;

            float maxBottom = 0;

            foreach (RenderingItem item in parentItem)
            {
                if (item is Group)
                    groupsCount++;

                // Items ending above the page top belong to earlier pages and are skipped.
                if (item.Measurements.Bottom < composition.CurrentTop)
                {
                    // Adjustment already made
                    continue;
                }

                if (null != prev)
                {
                    // Each visible item is stacked directly under the previous one, so earlier
                    // shifts carry down to its siblings.
                    item.MoveDownTo(prev.Measurements.Bottom);
                }
                // An item starting below the limit belongs to a later page, so the walk stops
                // here.
                if (item.Measurements.Top > bottom)
                {
                    // Item is not visible - stop here
                    break;
                }

                // Sequence example. It is possible to not move all items but the first. 
                //      [     OffsetHeight   ]
                //      [Top]   [-Page border-]
                //      [  Item              ]--
                if (Math.Abs(item.Measurements.Top - composition.CurrentTop) < 0.011 
                    && Math.Abs(top - composition.CurrentTop) > 0.01
                    && item.Measurements.VerticalState != Measurement.State.OutOfFlow
                    && item.Measurements.VerticalState != Measurement.State.TopOfPageOutOfFlow
                    )
                {
                    // An in-flow item that starts at the page top (within 0.011), while content
                    // should begin lower (top differs by more than 0.01, for example below a
                    // repeated header), is shifted down to top and tagged TopOfPage. Example: page
                    // top 100, header 30, top 130 gives offset 30, and enclosing groups grow by
                    // 30.
                    calculatedAdjustments.Add(item, top - composition.CurrentTop, Measurement.State.TopOfPage);
                    PropagateHeight(item.Parent, top - item.Measurements.Top);
                    item.MoveDownTo(top);
                }

                // Each item starts from the caller's full limit, so one group's footer reservation
                // does not reduce a sibling's room.
                maxBottom = bottom;

                if (item is Group)
                {
                    Group group = (Group)item;
                    RenderingItem header = null;
                    RenderingItem footer = null;
                    float currentTop = top;
                    // Lowers maxBottom by a repeating footer's height and reports whether a header
                    // or footer repeats on this page.
                    GetRepeatingHeaderFooterOnPage(group, top, ref maxBottom, out header, out footer);
                    // A limit above the start means not even the repeated sections fit. Example:
                    // top 700, limit 690 after reserving the footer.
                    if (top - maxBottom > 0)
                    {
                        // No space for repeating header - move group to next page
                        maxBottom = top;
                        // The first group inside a parent group makes the parent move instead.
                        // Otherwise this group is tagged MoveToTopOfNextPage, moved to the page
                        // bottom, and its enclosing groups grow by that distance.
                        if (parentItem is Group && groupsCount < 2)
                        {
                            moveToNextPage = true;
                        }
                        else
                        {
                            calculatedAdjustments.Add(group, Measurement.State.MoveToTopOfNextPage);
                            PropagateHeight(group.Parent, composition.CurrentBottom - group.Measurements.Top);
                            group.MoveDownTo(composition.CurrentBottom);
                        }
                        break;
                    }
                    if (null != header)
                    {
                        // The group's own children start below the repeated header.
                        currentTop += header.Measurements.Height;
                    }
                    bool moveGroupToNextPage = false;
                    // Groups with nested groups recurse. Leaf groups flow their sections through
                    // CalculateLeafGroup. Both may lower maxBottom when content overflows.
                    if (HasSubGroups(group))
                    {
                        calculatedAdjustments.AddRange(CalculateRepeatingGroups(group, currentTop, ref maxBottom, out moveGroupToNextPage));
                    }
                    else
                    {
                        calculatedAdjustments.AddRange(CalculateLeafGroup(group, currentTop, ref maxBottom, out moveGroupToNextPage));
                    }
                    if (moveGroupToNextPage)
                    {
                        // Even one visible item in container group did not fit - move entire group to next page.
                        maxBottom = top;
                        // The whole group moves, so no repeated header or footer is placed for it
                        // on this page.
                        header = null;
                        footer = null;
                        if (parentItem is Group && groupsCount < 2)
                        {
                            moveToNextPage = true;
                        }
                        else
                        {
                            calculatedAdjustments.Add(group, Measurement.State.MoveToTopOfNextPage);
                            PropagateHeight(group.Parent, composition.CurrentBottom - group.Measurements.Top);
                            group.MoveDownTo(composition.CurrentBottom);
                        }
                        break;
                    }
                    if (null != header)
                    {
                        // The repeated header is placed out of flow at the group's start on this
                        // page. Its offset is measured from the page top.
                        calculatedAdjustments.Add(header, top - composition.CurrentTop, Measurement.State.TopOfPageOutOfFlow);
                    }
                    if (null != footer)
                    {
                        // The footer is placed at the current limit, then the limit rises by its
                        // height so the caller sees the space used. Example: footer 40, children
                        // end at 820 → footer at 820 and maxBottom becomes 860.
                        calculatedAdjustments.Add(footer, maxBottom - composition.CurrentTop, Measurement.State.TopOfPageOutOfFlow);
                        maxBottom += footer.Measurements.Height;
                    }
                }

                // The next sibling's start top is this item's bottom.
                top = item.Measurements.Bottom;
                prev = item;
            }
            // The caller's limit becomes the last processed item's maxBottom.
            bottom = maxBottom;
            return calculatedAdjustments;
        }

        /// <summary>
        /// Flows the sections of a group without subgroups starting at top. The first visible
        /// section is aligned to top, and later ones are stacked under their predecessors. The
        /// first section that crosses bottom ends the walk, and bottom then becomes the end of the
        /// last section that fit.
        /// </summary>
        private Adjustments CalculateLeafGroup(Group group, float top, ref float bottom, out bool moveGroupToNextPage)
        {
            moveGroupToNextPage = false;
            Adjustments calculatedAdjustments = new Adjustments();
            RenderingItem prev = null;
            foreach (RenderingItem item in group)
            {
                if (item.Measurements.Bottom < composition.CurrentTop)
                {
                    // Movement already calculated
                    continue;
                }

                if (null != prev)
                {
                    item.MoveDownTo(prev.Measurements.Bottom);
                }
                // An item that crosses the limit makes the limit the end of the previous item.
                if (item.Measurements.Bottom > bottom)
                {
                    // Item is not visible - try to move it to next page
                    bottom = top;
                    // If the overflowing item is the group's first child, the whole group must
                    // move. If it is a visible, repeating footer with a height, its space is given
                    // back and it stays for placement as the repeated footer.
                    if (item == group.Items[0])
                    {
                        // Let's move the group
                        moveGroupToNextPage = true;
                    }
                    else if (item == group.Footer
                        && group.Footer.OnEveryPage
                        && group.Footer.Measurements.Visible
                        && group.Footer.Measurements.Height > 0
                        )
                    {
                        // Ignore last item on page if this is group footer that should repeat on every page
                        bottom += item.Measurements.Height;
                    }
                    else
                    {
                        // Otherwise only this item goes to the next page, and the group chain
                        // grows by the distance it moved.
                        calculatedAdjustments.Add(item, Measurement.State.MoveToTopOfNextPage);
                        PropagateHeight(group, composition.CurrentBottom - item.Measurements.Top);
                        item.MoveDownTo(composition.CurrentBottom);
                    }
                    break;
                }

                // Sequence example. It is possible to not move all items but the first. 
                //      [     OffsetHeight   ]
                //      [Top]   [-Page border-]
                //      [  Item              ]--
                if (null == prev)
                {
                    // Only the first visible child is aligned to the content start, with tolerance
                    // 0.01. Later children follow by stacking.
                    if (Math.Abs(item.Measurements.Top - top) > 0.01)
                    {
                        calculatedAdjustments.Add(item, top - composition.CurrentTop, Measurement.State.TopOfPage);
                        PropagateHeight(group, top - item.Measurements.Top);
                        item.MoveDownTo(top);

                    }
                }
                top = item.Measurements.Bottom;
                prev = item;
            }
            return calculatedAdjustments;
        }

        /// <summary>
        /// Adds offset to the height of item and of each enclosing Group up the parent chain. It
        /// stops at the first item that is not a Group, such as the report, or at null.
        /// </summary>
        private void PropagateHeight(RenderingItem item, float offset)
        {
            while (item is Group)
            {
                item.Measurements.Height += offset;
                item = item.Parent;
            }
        }

        private bool HasSubGroups(RenderingItemContainer item)
        {
            foreach (RenderingItem nestedItem in item.Items)
            {
                if (nestedItem is Group)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// A header counts only when its group began above top, that is on an earlier page. A
        /// repeating footer always lowers bottom by its height. It is returned only when the
        /// group's part on this page, measured from top after any header, would pass the unreduced
        /// bottom. Returns true when either section is found.
        /// </summary>
        private bool GetRepeatingHeaderFooterOnPage(Group group, float top, ref float bottom, out RenderingItem header, out RenderingItem footer)
        {
            header = footer = null;
            GroupSection groupHeader = group.Header;
            if (null != groupHeader
                && groupHeader.OnEveryPage
                && groupHeader.Measurements.Visible
                && groupHeader.Measurements.Height > 0
                && group.Measurements.Top < top
                )
            {
                header = groupHeader;
                top += groupHeader.Measurements.Height;
            }
            GroupSection groupFooter = group.Footer;
            if (null != groupFooter
                && groupFooter.OnEveryPage
                && groupFooter.Measurements.Visible
                && groupFooter.Measurements.Height > 0
                )
            {
                // Example: page top 100, group 80 to 600, top 130 after a 30-high header, bottom
                // 500. 130 + (600 − 100) = 630 > 500, so the footer is returned and bottom becomes
                // 500 minus the footer height.
                float offset = Math.Max(composition.CurrentTop, group.Measurements.Top);
                if (top + (group.Measurements.Bottom - offset) > bottom)
                {
                    footer = groupFooter;
                }
                bottom -= groupFooter.Measurements.Height;
            }
            return null != header || null != footer;
        }

        internal override void RenderToPage(Measurement parentClipBorder)
        {
            // The root renders without a parent clip border.
            base.RenderToPage(null);
        }

        protected override bool ShouldRenderToPage(Measurement parentClipBorder)
        {
            // The root is rendered on every page.
            return true;
        }

        /// <summary>
        /// The report root draws no background of its own.
        /// </summary>
        protected override void RenderBackground(Measurement parentClipBorder)
        {
        }

        protected override void Render(Measurement parentClipBorder)
        {
            Telerik.Reporting.Report documentReport = (Telerik.Reporting.Report)source;
            // Raises NewPage on the source report with the current page number and count before
            // the page sections are drawn.
            documentReport.RaiseNewPage(new PageEventArgs(composition.PageNumber, composition.PageCount));

            ProcessPageInfo();

            AddPageHeaderFooter();
        }

        private void AddPageHeaderFooter()
        {
            AddPageHeaderFooter(CompositionBase.PageArea.Header, pageHeader, pageHeader != null && pageHeader.OnFirstPage, new RenderPageSection(RenderPageHeader));
            AddPageHeaderFooter(CompositionBase.PageArea.Footer, pageFooter, pageFooter != null && pageFooter.OnFirstPage, new RenderPageSection(RenderPageFooter));
            // Afterwards the page area returns to Body, so later drawing targets the body.
            composition.CurrentPageArea = CompositionBase.PageArea.Body;
        }

        /// <summary>
        /// With a single page, the section is drawn only if renderOnSinglePage is set. Callers pass
        /// the section's OnFirstPage for this. Otherwise it is skipped on the first page unless
        /// OnFirstPage, and on the last page unless OnLastPage. Example: page 1 of 3 with
        /// OnFirstPage false is skipped.
        /// </summary>
        private void AddPageHeaderFooter(CompositionBase.PageArea pageArea, PageSection section, bool renderOnSinglePage, RenderPageSection renderCallback)
        {
            bool shouldRender = false;
            if (null != section)
            {
                if (1 == composition.PageCount)
                {
                    if (renderOnSinglePage)
                    {
                        shouldRender = true;
                    }
                }
                else if ((1 != composition.PageNumber || section.OnFirstPage)
                    && (composition.PageCount != composition.PageNumber || section.OnLastPage)
                    )
                {
                    shouldRender = true;
                }
            }
            if (shouldRender)
            {
                composition.CurrentPageArea = pageArea;
                renderCallback(section);
            }
        }

        private void RenderPageHeader(PageSection section)
        {
            RenderPageHeaderFooter(section, composition.CurrentTop);
        }

        private void RenderPageFooter(PageSection section)
        {
            // The footer is placed so that its bottom meets the page body bottom.
            RenderPageHeaderFooter(section, (composition.CurrentBottom - pageFooter.Measurements.Height));
        }

        /// <summary>
        /// Lays the section out afresh for each page: it is reset, positioned at top and the
        /// current left, stretched to the page width and has its content restarted. It is measured
        /// horizontally before vertically, so its width is settled before heights that depend on
        /// it. It is then drawn clipped to its own bounds.
        /// </summary>
        private void RenderPageHeaderFooter(PageSection section, float top)
        {
            section.NewVerticalPage();
            section.MoveDownTo(top);
            section.MoveRightTo(composition.CurrentLeft);
            section.Measurements.Width = composition.Context.PageWidth;
            section.RestartContent();
            float dummy1, dummy2;
            section.CalculatePage(CompositionBase.Orientation.Horizontal, out dummy1, out dummy2);
            section.CalculatePage(CompositionBase.Orientation.Vertical, out dummy1, out dummy2);
            section.RenderToPage(section.Measurements);
        }

        private void ProcessPageInfo()
        {
        }

        private delegate void RenderPageSection(PageSection section);
    }
}

/*
 * Builds the rendering-item list for one report item's children. For a report, Create calls
 * FillReport: page header and footer are stored on the rendering Report, and the report header,
 * groups and report footer are stacked by a shared running top. For any other item, Fill wraps
 * each child through RenderingItemFactory. Every child passes through AddItem, which may surround
 * it with PageBreak markers and raises the parent's HasForcedPageBreak flag.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.ImageRendering
{
    internal class RenderingItemCollection : CollectionBase
    {
        public static RenderingItemCollection Create(ReportItemBase source, RenderingItem parent, CompositionBase composition)
        {
            RenderingItemCollection collection = new RenderingItemCollection();
            // A null source, or one with no items, yields an empty collection rather than null.
            if (source != null && source.Items.Count > 0)
            {
                if (source is Telerik.Reporting.Report)
                    collection.FillReport((Telerik.Reporting.Report)source, parent, composition);
                else
                    collection.Fill(source, parent, composition);
            }
            return collection;
        }

        internal RenderingItem this[int index]
        {
            get { return ((RenderingItem)List[index]); }
            set { List[index] = value; }
        }

        internal int Add(RenderingItem item)
        {
            return List.Add(item);
        }

        private void Fill(ReportItemBase source, RenderingItem parent, CompositionBase composition)
        {
            foreach (ReportItemBase item in source.Items)
            {
                RenderingItem renderingItem = RenderingItemFactory.Create(item, parent, composition);
                AddItem(renderingItem, parent, composition);
            }
        }

        private void FillReport(Telerik.Reporting.Report source, RenderingItem parent, CompositionBase composition)
        {
            // The parent must be the rendering Report, or the cast throws. Page header and footer
            // go into its properties, not into this collection, so they take no part in stacking
            // the body.
            Report report = (Report)parent;
            ReportItemBase item = source.Items.FindItem(typeof(PageHeaderSection));
            if (null != item)
            {
                report.PageHeader = (PageSection)RenderingItemFactory.Create(item, report, composition);
            }
            item = source.Items.FindItem(typeof(PageFooterSection));
            if (null != item)
            {
                report.PageFooter = (PageSection)RenderingItemFactory.Create(item, report, composition);
            }
            // Running vertical position passed by reference. Each section or group added raises it
            // by its height, so parts follow each other without overlap. Example: report header
            // 40, groups 100 and 60, footer 20 give tops 0, 40, 140 and 200.
            float top = 0;

            AddSection(source, typeof(ReportHeaderSection), report, composition, ref top);
            AddContent(source, report, composition, ref top);
            AddSection(source, typeof(ReportFooterSection), report, composition, ref top);
        }

        private void AddContent(Telerik.Reporting.Report report, RenderingItem parent, CompositionBase composition, ref float top)
        {
            foreach (Telerik.Reporting.Group group in report.Groups)
            {
                // AddGroup positions the group at the current top and advances top before AddItem
                // inserts it.
                AddItem(AddGroup(group, parent, composition, ref top), parent, composition);
            }
        }

        /// <summary>
        /// Builds a Group whose children are positioned relative to a child top that starts at 0.
        /// The order is header, then either nested groups or details, then footer. When subgroups
        /// exist, the details are not added. The group's height becomes the sum of its children's
        /// heights, and the caller's top advances by that height.
        /// </summary>
        private Group AddGroup(Telerik.Reporting.Group group, RenderingItem parent, CompositionBase composition, ref float top)
        {
            Group result = new Group(parent, composition);
            // The group is placed before its children are laid out, at the caller's running top.
            result.MoveDownTo(top);

            float childTop = 0;
            RenderingItem renderingItem;

            if (null != group.GroupHeader)
            {
                renderingItem = RenderingItemFactory.Create(group.GroupHeader, result, composition);
                result.Items.AddItem(renderingItem, result, composition);
                renderingItem.MoveDownTo(childTop);
                childTop += renderingItem.Measurements.Height;
                // The cast assumes the factory produced a GroupSection for the group header.
                result.Header = (GroupSection)renderingItem;
            }
            if (group.SubGroups.Count > 0)
            {
                foreach (Telerik.Reporting.Group subGroup in group.SubGroups)
                {
                    // Nested groups share childTop by reference, so each subgroup starts where the
                    // previous one ended and nests recursively.
                    result.Items.AddItem(AddGroup(subGroup, result, composition, ref childTop), result, composition);
                }
            }
            else if (group.Details.Count > 0)
            {
                foreach (Telerik.Reporting.DetailSection detail in group.Details)
                {
                    renderingItem = RenderingItemFactory.Create(detail, result, composition);
                    // FirstDetail is set once, by the first detail. LastDetail is overwritten each
                    // time and ends as the last one.
                    result.FirstDetail = result.FirstDetail ?? renderingItem;
                    result.LastDetail = renderingItem;
                    renderingItem.MoveDownTo(childTop);
                    childTop += renderingItem.Measurements.Height;
                    result.Items.AddItem(renderingItem, result, composition);
                }
            }
            if (null != group.GroupFooter)
            {
                renderingItem = RenderingItemFactory.Create(group.GroupFooter, result, composition);
                renderingItem.MoveDownTo(childTop);
                result.Items.AddItem(renderingItem, result, composition);
                childTop += renderingItem.Measurements.Height;
                result.Footer = (GroupSection)renderingItem;
            }
            // The height is the stacked total of header, body and footer. Example: header 20,
            // details 30 and 30, footer 10 give 90.
            result.Measurements.Height = childTop;
            result.InitItems();
            // The caller's running top moves past this group, so the next sibling group starts
            // right below it.
            top += result.Measurements.Height;
            return result;
        }

        /// <summary>
        /// Adds the single section of the given type, if the report has one, at the running top and
        /// advances top by its height.
        /// </summary>
        private void AddSection(Telerik.Reporting.Report report, Type sectionType, RenderingItem parent, CompositionBase composition, ref float top)
        {
            ReportSectionBase source = (ReportSectionBase)report.Items.FindItem(sectionType);
            if (null != source)
            {
                RenderingItem item = RenderingItemFactory.Create(source, parent, composition);
                item.MoveDownTo(top);
                top += item.Measurements.Height;
                AddItem(item, parent, composition);
            }
        }

        /// <summary>
        /// A page break requested at the start is inserted before the item, at the item's top. One
        /// requested at the end is inserted after it, at its bottom. The parent's forced-break flag
        /// is ORed with the child's, so once any child has a forced break, the parent keeps it.
        /// </summary>
        private void AddItem(RenderingItem item, RenderingItem parent, CompositionBase composition)
        {
            if (item.ShouldPageBreakAtStart)
            {
                Add(CreatePageBreak(parent, composition, item.Measurements.Top));
            }
            Add(item);
            if (item.ShouldPageBreakAtEnd)
            {
                Add(CreatePageBreak(parent, composition, item.Measurements.Bottom));
            }
            parent.Measurements.HasForcedPageBreak |= item.Measurements.HasForcedPageBreak;
        }

        /// <summary>
        /// Creating a break also marks the parent as having a forced page break.
        /// </summary>
        private PageBreak CreatePageBreak(RenderingItem parent, CompositionBase composition, float top)
        {
            PageBreak pageBreak = new PageBreak(parent, composition);
            pageBreak.Measurements.Top = top;
            parent.Measurements.HasForcedPageBreak = true;
            return pageBreak;
        }
    }
}

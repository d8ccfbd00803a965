/*
 * Base for rendering items that hold children. It builds the child collection from the source,
 * keeps an index order sorted by Left, records for each child the siblings that lie wholly above
 * or to its left, and shifts the children by the container's origin. Moves, page resets and Done
 * checks recurse into the children. CalculatePage lays out one page in one orientation by
 * forwarding the call to each child, sizing the container to fit them, and repeating while
 * CalculateItemMeasurement returns adjustments. RenderToPage draws the container and then its
 * children.
 */
using System;
using System.Collections;

namespace Telerik.Reporting.ImageRendering
{
    internal abstract class RenderingItemContainer : RenderingItem, IEnumerable
    {
        internal RenderingItemCollection Items
        {
            get { return items; }
        }

        protected RenderingItemContainer(ReportItemBase source, RenderingItem parent, CompositionBase composition)
            : base(source, parent, composition)
        {
            // The collection must exist before Init, which sorts it, links dependencies and shifts
            // each child.
            items = RenderingItemCollection.Create(source, this, composition);
            Init();
        }

        public IEnumerator GetEnumerator()
        {
            if (items != null)
                return items.GetEnumerator();

            return null;
        }

        /// <summary>
        /// An empty collection is left as it is, so the left-to-right index array stays null in
        /// that case. Each child is shifted by the container's Left and Top; for example, a child
        /// at Left 10 in a container at Left 200 ends at 210.
        /// </summary>
        protected void Init()
        {
            if (items.Count > 0)
            {
                SortRenderingItemsLeftToRight();

                CalculateChildrenDependencies();

                //Move all items to report top
                for (int ii = 0; ii < items.Count; ++ii)
                {
                    items[ii].MoveRight(Measurements.Left);
                    items[ii].MoveDown(Measurements.Top);
                }
            }
        }

        /// <summary>
        /// A zero offset does nothing; otherwise the container and every child move by the same
        /// amount, which keeps their relative layout.
        /// </summary>
        internal override void MoveRight(float offset)
        {
            if (0f != offset)
            {
                base.MoveRight(offset);
                for (int ii = 0; ii < items.Count; ++ii)
                    items[ii].MoveRight(offset);
            }
        }

        internal override void MoveDown(float offset)
        {
            if (0f != offset)
            {
                base.MoveDown(offset);
                for (int ii = 0; ii < items.Count; ++ii)
                    items[ii].MoveDown(offset);
            }
        }

        /// <summary>
        /// The container is Done only when every child is Done and its own box lies above the
        /// current page: Bottom before CurrentTop, or on it with non-zero height. Example: with
        /// Bottom 1000 and CurrentTop 1000, a height of 50 is done, while a height of 0 still
        /// counts as on this page. The result latches.
        /// </summary>
        internal override bool Done
        {
            get
            {
                if (!Measurements.Done)
                {
                    for (int ii = 0; ii < items.Count; ++ii)
                    {
                        if (!items[ii].Done)
                            return false;
                    }
                    if (Measurements.Bottom >= composition.CurrentTop &&
                        (Measurements.Bottom != composition.CurrentTop || 0F == Measurements.Height))
                    {
                        return false;
                    }

                    Measurements.Done = true;
                }
                return true;
            }
        }

        /// <summary>
        /// Resets run on the container first and then on each child in collection order.
        /// </summary>
        internal override void RestartContent()
        {
            base.RestartContent();
            for (int ii = 0; ii < items.Count; ++ii)
                items[ii].RestartContent();
        }

        internal override void NewVerticalPage()
        {
            base.NewVerticalPage();
            for (int ii = 0; ii < items.Count; ++ii)
                items[ii].NewVerticalPage();
        }

        internal override void NewHorizontalPage()
        {
            base.NewHorizontalPage();
            for (int ii = 0; ii < items.Count; ++ii)
                items[ii].NewHorizontalPage();
        }

        /// <summary>
        /// Finished items and items above the page only report their own extent and release
        /// content. In a horizontal pass, an item left of the page likewise reports its own span
        /// without visiting its children.
        /// </summary>
        internal override void CalculatePage(CompositionBase.Orientation orientation, out float minimumCoordinate, out float distance)
        {
            AdjustOriginFromPriorItems(orientation);

            Measurement.Placement placement = Measurements.VerticalPosition(composition);
            if (!Done && Measurement.Placement.Above != placement)
            {
                if (CompositionBase.Orientation.Horizontal == orientation)
                {
                    placement = Measurements.HorizontalPosition(composition);
                    if (Measurement.Placement.AtLeft == placement)
                    {
                        minimumCoordinate = Measurements.Left;
                        distance = Measurements.Width;
                        return;
                    }
                }

                // Saved before any child is touched, so an adjustment can roll the container back
                // to this state.
                ItemState savedState = SaveState();

                Adjustments adjustments = null;
                // Iterate over children until we're sure they are correctly placed
                do
                {
                    // The totals are reset on each pass because an adjustment may have moved the
                    // children.
                    minimumCoordinate = float.MaxValue;
                    distance = 0.0f;
                    RenderingItem child = null;
                    float childMinimumCoordinate = 0.0f;
                    float childDistance = 0.0f;
                    float minimumFirstRowCoordinate = float.MaxValue;
                    float maximumFirstRowDistance = 0.0f;

                    // Calculate each child's position
                    for (int ii = 0; ii < items.Count; ++ii)
                    {
                        // Horizontal passes visit children in Left order; vertical passes use
                        // collection order.
                        if (CompositionBase.Orientation.Horizontal == orientation && null != renderingItemIndexesLeftToRight)
                        {
                            child = items[renderingItemIndexesLeftToRight[ii]];
                        }
                        else
                        {
                            child = items[ii]; 
                        }
                        // In a horizontal pass, a child lying above the current vertical page is
                        // not recalculated; only its horizontal span feeds the first-row totals,
                        // which are used when no other child contributes.
                        if (CompositionBase.Orientation.Horizontal == orientation &&
                            Measurement.Placement.Above == child.Measurements.VerticalPosition(composition))
                        {
                            RenderingItem.AdjustBounds(child.Measurements.Left,
                                child.Measurements.Width, ref minimumFirstRowCoordinate,
                                ref maximumFirstRowDistance);
                        }
                        else
                        {
                            // forward the call
                            child.CalculatePage(orientation, out childMinimumCoordinate, out childDistance);
                            RenderingItem.AdjustBounds(childMinimumCoordinate, childDistance, ref minimumCoordinate,
                                ref distance);

                            // propagate child's property
                            if (child.Measurements.HasForcedPageBreak)
                                Measurements.HasForcedPageBreak = true;
                        }
                    }

                    // adjust item's size to include calculated nested items
                    if (CompositionBase.Orientation.Vertical == orientation)
                    {
                        // When no child contributed, the extent is measured from the container's
                        // own Top.
                        if (float.MaxValue == minimumCoordinate)
                        {
                            minimumCoordinate = Measurements.Top;
                        }

                        // The children's extent measured from the container's top. Example: Top
                        // 100, child minimum 120 and distance 300 give 320.
                        float deltaToBottom = minimumCoordinate + distance - Measurements.Top;

                        // A non-null result from the subclass repeats the whole child pass.
                        adjustments = CalculateItemMeasurement(orientation, deltaToBottom, savedState, adjustments);

                        // After sizing, the container reports its own box rather than the
                        // children's.
                        minimumCoordinate = Measurements.Top;
                        distance = Measurements.Height;
                    }
                    else
                    {
                        // (orientation == CompositionBase.Orientation.Horizontal) 
                        if (float.MaxValue == minimumCoordinate)
                        {
                            // With no calculated child, the spans of children above the page are
                            // used, and failing that the container's own Left.
                            if (float.MaxValue != minimumFirstRowCoordinate)
                                RenderingItem.AdjustBounds(minimumFirstRowCoordinate, maximumFirstRowDistance,
                                    ref minimumCoordinate, ref distance);
                            else
                            {

                                minimumCoordinate = Measurements.Left;
                            }
                        }

                        float deltaToRight = minimumCoordinate + distance - Measurements.Left;

                        adjustments = CalculateItemMeasurement(orientation, deltaToRight, savedState, adjustments);

                        minimumCoordinate = Measurements.Left;
                        distance = Measurements.Width;
                    }
                } while (null != adjustments);
            }
            else
            {
                // Reports its own box in the current orientation before releasing content.
                if (CompositionBase.Orientation.Vertical == orientation)
                {
                    minimumCoordinate = Measurements.Top;
                    distance = Measurements.Height;
                }
                else
                {
                    // (orientation == CompositionBase.Orientation.Horizontal) 
                    minimumCoordinate = Measurements.Left;
                    distance = Measurements.Width;
                }

                // release content on vertical or horizontal orientation
                ReleaseContent();
            }
        }

        /// <summary>
        /// The base version only grows the box. Example: with height 50, a child extent of 80 gives
        /// height 80 and adds 30 to DeltaY, while 40 leaves it at 50. It returns null, so
        /// CalculatePage makes a single pass.
        /// </summary>
        protected virtual Adjustments CalculateItemMeasurement(CompositionBase.Orientation orientation, float childrenMaximumDistance,
                                                     ItemState savedState, Adjustments adjustments)
        {
            if (CompositionBase.Orientation.Vertical == orientation)
            {
                if (Measurements.Height < childrenMaximumDistance)
                {
                    Measurements.AdjustHeightTo(childrenMaximumDistance);
                }
            }
            else
            {
                if (Measurements.Width < childrenMaximumDistance)
                {
                    Measurements.AdjustWidthTo(childrenMaximumDistance);
                }
            }

            base.CalculateItemMeasurement(orientation);

            return null;
        }

        /// <summary>
        /// Returns the distance that would move the container to the next page, and 0 outside the
        /// body area. Vertically it must start on this page, not be at the page top, fit within one
        /// page height and have no forced break. Example: CurrentBottom 1000, Top 900 and Height
        /// 300 with CurrentHeight 1000 give 100.
        /// </summary>
        internal override float KeepTogether(CompositionBase.Orientation orientation)
        {
            if (CompositionBase.PageArea.Body != composition.CurrentPageArea) return 0f;

            if (CompositionBase.Orientation.Vertical == orientation)
            {
                if (Measurement.Placement.Starts == Measurements.VerticalPosition(composition)
                    && Measurements.Top != composition.CurrentTop
                    && Measurements.Height <= composition.CurrentHeight
                    && !Measurements.HasForcedPageBreak
                    )
                {
                    return composition.CurrentBottom - Measurements.Top;
                }
            }
            else
            {
                // (orientation == CompositionBase.Orientation.Horizontal) 
                if (Measurement.Placement.Starts == Measurements.HorizontalPosition(composition)
                    && Measurements.Width <= composition.CurrentWidth)
                {
                    return composition.CurrentRight - Measurements.Left;
                }
            }

            return 0f;
        }

        /// <summary>
        /// Background, own content and children are drawn in that order, so later drawings cover
        /// earlier ones.
        /// </summary>
        internal override void RenderToPage(Measurement parentClipBorder)
        {
            if (ShouldRenderToPage(parentClipBorder))
            {
                BeginRender(parentClipBorder);
                RenderBackground(parentClipBorder);
                Render(parentClipBorder);
                RenderChildren(parentClipBorder);
                EndRender(parentClipBorder);
            }
        }

        protected virtual void RenderChildren(Measurement parentClipBorder)
        {
            for (int ii = 0; ii < items.Count; ++ii)
            {
                items[ii].RenderToPage(parentClipBorder);
            }
        }

        void CalculateChildrenDependencies()
        {
            CalculateChildrenVerticalDependencies();
            CalculateChildrenHorizontalDependencies();
        }

        /// <summary>
        /// For each child, the children after it in collection order whose top is at or below its
        /// bottom get it added to their RenderingItemsAbove. A zero-height child is linked only if
        /// it is a DummyRenderingItem such as PageBreak.
        /// </summary>
        void CalculateChildrenVerticalDependencies()
        {
            RenderingItem renderingItemTop = null;
            RenderingItem renderingItemBottom = null;
            Measurement measurementTop = null;
            Measurement measurementBottom = null;
            float boundaryBottom = -1;
            float topItemBottom = 0;

            for (int indexTop = 0; indexTop < items.Count; ++indexTop)
            {
                renderingItemTop = items[indexTop];
                measurementTop = renderingItemTop.Measurements;

                topItemBottom = measurementTop.Bottom; // increase performance - calculate once
                boundaryBottom = -1;

                // do a second loop from the outer loop ["indexTop"] to indexBottom+1
                for (int indexBottom = indexTop + 1; indexBottom < items.Count; ++indexBottom)
                {
                    renderingItemBottom = items[indexBottom];
                    measurementBottom = renderingItemBottom.Measurements;

                    // The inner scan stops at the first child whose top reaches boundaryBottom,
                    // the smallest bottom among children already linked in this scan. Example: A
                    // has bottom 50; B with top 60 and bottom 100 is linked and sets the boundary
                    // to 100; C with top 100 ends the scan and is not linked to A.
                    if (boundaryBottom >= 0 && boundaryBottom <= measurementBottom.Top)
                    {
                        break;
                    }

                    // only add items that start a little bit below the beginning of the other(bool.Top)
                    // only respect items that have 'something' to print. ie newLine is in the middle
                    if (  topItemBottom <= measurementBottom.Top &&
                          ((renderingItemTop is DummyRenderingItem) || (measurementTop.Height > 0.0F)))
                    {
                        if (null == renderingItemBottom.RenderingItemsAbove)
                        {
                            renderingItemBottom.RenderingItemsAbove = new RenderingItemCollection();
                        }
                        // adds items to the dependencyCollection while adjusting the boundaryBottom
                        renderingItemBottom.RenderingItemsAbove.Add(renderingItemTop);
                        if (boundaryBottom < 0 || boundaryBottom > measurementBottom.Bottom)
                        {
                            boundaryBottom = measurementBottom.Bottom;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The same linking runs horizontally in Left order into RenderingItemsLeft, with two
        /// differences: zero-width children never link, and the stop test is strict, so a child
        /// starting exactly at boundaryRight is still examined.
        /// </summary>
        void CalculateChildrenHorizontalDependencies()
        {
            RenderingItem renderingItemLeft = null;
            RenderingItem renderingItemRight = null;
            Measurement measurementLeft = null;
            Measurement measurementRight = null;
            float leftItemRight = 0;
            float boundaryRight = -1;

            for (int indexLeft = 0; indexLeft < items.Count; ++indexLeft)
            {
                renderingItemLeft = items[renderingItemIndexesLeftToRight[indexLeft]];
                measurementLeft = renderingItemLeft.Measurements;

                leftItemRight = measurementLeft.Right; // increase performance - calculate once
                boundaryRight = -1;

                // do a second loop from the outer loop ["indexLeft"] to indexRight+1
                for (int indexRight = indexLeft + 1; indexRight < items.Count; ++indexRight)
                {
                    renderingItemRight = items[renderingItemIndexesLeftToRight[indexRight]];
                    measurementRight = renderingItemRight.Measurements;

                    if (boundaryRight >= 0 && boundaryRight < measurementRight.Left)
                    {
                        break;
                    }
                    // only add items that start a little bit to the right of the beginning of the other(bool.Left)
                    // only respect items that have 'something' to print. ie newLine is in the middle
                    if (leftItemRight <= measurementRight.Left && measurementLeft.Width > 0)
                    {
                        if (null == renderingItemRight.RenderingItemsLeft)
                        {
                            renderingItemRight.RenderingItemsLeft = new RenderingItemCollection();
                        }
                        // adds items to the dependencyCollection while adjusting the left boundary
                        renderingItemRight.RenderingItemsLeft.Add(renderingItemLeft);
                        if (boundaryRight < 0 || boundaryRight > measurementRight.Right)
                        {
                            boundaryRight = measurementRight.Right;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Only the index array is sorted by Left; the children stay in collection order.
        /// </summary>
        void SortRenderingItemsLeftToRight()
        {
            if (items.Count > 0)
            {
                renderingItemIndexesLeftToRight = new int[items.Count];
                for (int i = 0; i < items.Count; ++i)
                {
                    renderingItemIndexesLeftToRight[i] = i;
                }
                Array.Sort(renderingItemIndexesLeftToRight, this.SortItemsLeftToRight);
            }
        }

        int SortItemsLeftToRight(int index1, int index2)
        {
            Measurement measurement1 = items[index1].Measurements;
            Measurement measurement2 = items[index2].Measurements;

            return measurement1.CompareTo(measurement2);
        }

        internal override ItemState SaveState()
        {
            ContainerItemState state = new ContainerItemState();
            state.Save(this);
            return state;
        }

        protected RenderingItemCollection items;
        /// <summary>
        /// Null until Init finds at least one child; CalculatePage checks for null before using it.
        /// </summary>
        private int[] renderingItemIndexesLeftToRight = null;
    }
}

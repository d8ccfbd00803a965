/*
 * Records a pending shift of one rendering item and applies it later along one orientation. The
 * shift has an offset, an optional target size and an optional page-flow state. Adjustments is a
 * list of these: a layout pass fills it with Add calls and later replays every entry in insertion
 * order through Apply. On the vertical axis a state other than Unknown is written into the item's
 * measurements. On the horizontal axis the state is ignored.
 */
using System.Collections.Generic;

namespace Telerik.Reporting.ImageRendering
{
    internal class Adjustment
    {
        private RenderingItem item;
        private float offset;
        /// <summary>
        /// Target height (vertical) or width (horizontal). NaN means Apply leaves the size
        /// unchanged.
        /// </summary>
        private float distance;
        /// <summary>
        /// Unknown means Apply keeps the item's current vertical state.
        /// </summary>
        private Measurement.State state;

        internal Adjustment(RenderingItem item, float offset, float distance, Measurement.State state)
        {
            this.item = item;
            this.offset = offset;
            this.distance = distance;
            this.state = state;
        }

        /// <summary>
        /// Offset-only form with no size change and Unknown state, so a vertical Apply moves the
        /// item but leaves its state alone.
        /// </summary>
        internal Adjustment(RenderingItem item, float offset)
            : this(item, offset, float.NaN, Measurement.State.Unknown)
        {
        }

        /// <summary>
        /// State-only form with a zero offset. For MoveToTopOfNextPage, Apply then changes nothing
        /// but the state.
        /// </summary>
        internal Adjustment(RenderingItem item, Measurement.State state)
            : this(item, 0, float.NaN, state)
        {
        }

        internal Adjustment(RenderingItem item, float offset, Measurement.State state)
            : this(item, offset, float.NaN, state)
        {
        }

        internal void Apply(CompositionBase.Orientation orientation)
        {
            if (CompositionBase.Orientation.Vertical == orientation)
            {
                if (Measurement.State.Unknown != state)
                {
                    item.Measurements.VerticalState = state;
                    // For any state except Normal, the offset also adds into VerticalStateOffset,
                    // so repeated adjustments of one item accumulate there.
                    if (Measurement.State.Normal != state)
                    {
                        item.Measurements.VerticalStateOffset += offset;
                    }
                }
                // Top-of-page and move-to-next-page states keep their offset only in
                // VerticalStateOffset and do not move the item. Every other state, Unknown
                // included, shifts the item down and adds the shift to DeltaY. Example: TopOfPage
                // with offset 12 adds 12 to VerticalStateOffset and leaves the position unchanged.
                if (Measurement.State.TopOfPage != state &&
                    Measurement.State.TopOfPageOutOfFlow != state &&
                    Measurement.State.MoveToTopOfNextPage != state)
                {
                    item.MoveDown(offset);
                    item.Measurements.DeltaY += offset;
                }
                if (!float.IsNaN(distance))
                {
                    item.Measurements.AdjustHeightTo(distance);
                }
            }
            else
            {
                // The horizontal pass ignores state and shifts right by the offset whatever the
                // state.
                item.MoveRight(offset);
                item.Measurements.DeltaX += offset;
                if (!float.IsNaN(distance))
                {
                    item.Measurements.AdjustWidthTo(distance);
                }
            }
        }

        public override string ToString()
        {
            // Debug text. A NaN distance prints as NaN.
            return "A: " + item + " OFFSET=" + offset + " STATUS=" + state + " DISTANCE=" + distance;
        }
    }

    /// <summary>
    /// Ordered list of adjustments that a layout pass collects before committing any of them.
    /// </summary>
    internal class Adjustments : List<Adjustment>
    {
        internal Adjustments()
        {
        }

        internal Adjustments(Adjustment adjustment)
        {
            base.Add(adjustment);
        }

        internal void Add(RenderingItem item, float offset, Measurement.State state)
        {
            base.Add(new Adjustment(item, offset, state));
        }

        internal void Add(RenderingItem item, Measurement.State state)
        {
            base.Add(new Adjustment(item, state));
        }

        internal void Apply(CompositionBase.Orientation orientation)
        {
            // Entries are applied in list order. Offsets add into DeltaX, DeltaY and
            // VerticalStateOffset, so two entries for the same item combine.
            foreach (Adjustment adjustment in this)
            {
                adjustment.Apply(orientation);
            }
        }

        public override string ToString()
        {
            string output = "";
            foreach (Adjustment item in this)
            {
                output += item + "\n";
            }
            return output;
        }
    }
}

/*
 * Invisible marker for a forced page break. When it overlaps the current page vertically it sets
 * HasForcedPageBreak and, unless it already sits at the page top, moves itself down to the page
 * bottom. It is Done once it lies above the current page, and it draws nothing.
 */
using System;

namespace Telerik.Reporting.ImageRendering
{
	internal class PageBreak : DummyRenderingItem
	{
        public PageBreak(RenderingItem parent, CompositionBase composition)
            : base(parent, composition)
		{
		}

        internal override bool Done
        {
            get
            {
                if (!Measurements.Done)
                {
                    // Done latches: once the break lies above the current page it stays done and
                    // its position is not checked again.
                    if (Measurement.Placement.Above == Measurements.VerticalPosition(composition))
                    {
                        Measurements.Done = true;
                    }
                }
                return Measurements.Done;
            }
        }

		protected override void CalculateItemMeasurement( CompositionBase.Orientation orientation )
		{
			if( CompositionBase.Orientation.Vertical == orientation && 
				Measurements.Top < composition.CurrentBottom &&
				Measurements.Bottom > composition.CurrentTop )
			{
				Measurements.HasForcedPageBreak = true;
				// A break within 0.01 of the page top is not moved, so it does not create an empty
				// page. Example: page 0 to 1000 with the break at 600 gives delta 400, moving its
				// top to 1000, and DeltaY records the 400.
				if( Math.Abs( composition.CurrentTop - Measurements.Top ) > 0.01f )
				{
					float delta = composition.CurrentBottom - Measurements.Top;
					MoveDown( delta );
					Measurements.DeltaY += delta;
				}
			}
			base.CalculateItemMeasurement( orientation );
		}

		internal override void RenderToPage(Measurement parentClipBorder)
		{
		}
	}
}

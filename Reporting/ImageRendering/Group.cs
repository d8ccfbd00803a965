/*
 * Lays out one report group as a container with no source item, using header, footer, first-detail
 * and last-detail references that other code assigns. During vertical page calculation it moves
 * its top down to follow a first child that moved, sets its height to span its children, and then
 * applies the keep-together mode read from the header's source. That mode can move the whole group
 * to the next page, or push the last detail onto the footer's page. At each new vertical page, a
 * footer left out of flow is put back into normal flow. Rendering is never skipped at group level,
 * and the group draws no background.
 */
using System;
using Telerik.Reporting.Processing;

namespace Telerik.Reporting.ImageRendering
{
	internal class Group : RenderingItemContainer
	{
		#region Internal properties

		internal GroupSection Header
		{
			get { return header; }
			set { 
                header = value;
                // Assigning a header caches its GroupKeepTogether, so the header's source must be
                // a GroupHeaderSection or the cast throws; a null header resets the mode to None,
                // which turns off all keep-together handling in CalculateItemMeasurement.
                if (header != null)
                {
                    groupKeepTogether = ((Telerik.Reporting.GroupHeaderSection)header.Source).GroupKeepTogether;
                }
                else
                {
                    groupKeepTogether = GroupKeepTogether.None;
                }
            }
		}

		internal GroupSection Footer 
		{
			get { return footer; }
			set { footer = value; }
		}

		internal RenderingItem FirstDetail 
		{
			get { return firstDetail; }
			set { firstDetail = value; }
		}

		internal RenderingItem LastDetail 
		{
			get { return lastDetail; }
			set { lastDetail = value; }
		}
		#endregion
		
	    internal Group(RenderingItem parent, CompositionBase composition)
            : base( null, parent, composition )
		{
		}

		internal void InitItems()
		{
			Init();
		}

		internal override void NewVerticalPage()
		{
			base.NewVerticalPage();
			// A footer marked OutOfFlow or TopOfPageOutOfFlow on the previous page is returned to
			// Normal flow with a zero offset and placed at the bottom of the next-to-last child,
			// so at least two children must exist when this runs.
			if (null != footer && 
				(Measurement.State.OutOfFlow == footer.Measurements.VerticalState ||
				Measurement.State.TopOfPageOutOfFlow == footer.Measurements.VerticalState
				))
			{
				footer.Measurements.VerticalState = Measurement.State.Normal;
				footer.Measurements.VerticalStateOffset = 0;
				footer.MoveDownTo(items[items.Count - 2].Measurements.Bottom);
			}
		}

		protected override Adjustments CalculateItemMeasurement(CompositionBase.Orientation orientation, 
			float childrenMaximumDistance, ItemState savedState, Adjustments adjustments)
		{
			if( null != items && items.Count > 0 ) 
			{
				if( CompositionBase.Orientation.Vertical == orientation ) 
				{
					float delta = 0.0f;
					// Only a first child that is in normal flow and whose top differs from the
					// group's top by more than 0.01 pulls the group down; the 0.01 tolerance
					// ignores float noise.
					RenderingItem item = items[ 0 ];
					if( item.Measurements.VerticalState != Measurement.State.OutOfFlow && 
						item.Measurements.VerticalState != Measurement.State.TopOfPageOutOfFlow && 
						Math.Abs( item.Measurements.Top - Measurements.Top ) > 0.01 ) 
					{
						// the group header moves down so the children move down
						delta = item.Measurements.Top - Measurements.Top;
						Measurements.DeltaY += delta;
						Measurements.Top = item.Measurements.Top;
					}
					// The children's extent was measured from the old top, so it shrinks by the
					// same delta. Example: group top 100, first child top 130, extent 200 gives
					// delta 30, new top 130, height 170.
					childrenMaximumDistance -= delta;

					// Unlike the base container, which only grows, the group's height is set to
					// exactly the children's extent and may shrink; DeltaY takes the difference.
					Measurements.DeltaY += childrenMaximumDistance - Measurements.Height;
					Measurements.Height = childrenMaximumDistance;
				}
			}
			if (groupKeepTogether != Telerik.Reporting.GroupKeepTogether.None)
			{
				// A non-zero distance means the whole group should start on the next page: the
				// saved state is restored and an adjustment of the group by that distance is
				// returned, and a non-null result makes the container's CalculatePage loop lay the
				// children out again.
				float distance = KeepTogether(orientation);
				if (0f != distance)
				{
					return RestoreAndAdjust(savedState,
											 new Adjustments(
											 new Adjustment( this, distance )),
											 orientation );
				}
                else if (CompositionBase.Orientation.Vertical == orientation &&
                   Telerik.Reporting.GroupKeepTogether.WholeGroup == groupKeepTogether &&
                   lastDetail != null &&
                   lastDetail.Measurements.Visible &&
                   footer != null && 
                   footer.Measurements.Visible)
                {
                    // WholeGroup case: when the last detail is in the page or starts on it, while
                    // the footer starts on this page or lies below it, the last detail is restored
                    // and adjusted to MoveToTopOfNextPage so it does not stay on this page apart
                    // from the footer.
                    Measurement.Placement placementFooter = footer.Measurements.VerticalPosition(composition);
                    Measurement.Placement placementLastDetail = lastDetail.Measurements.VerticalPosition(composition);
                    if ((Measurement.Placement.InPage == placementLastDetail || Measurement.Placement.Starts == placementLastDetail) &&
                        (Measurement.Placement.Starts == placementFooter || Measurement.Placement.Below == placementFooter))
                    {
                        return RestoreAndAdjust(savedState,
											 new Adjustments(
											 new Adjustment( lastDetail, Measurement.State.MoveToTopOfNextPage )),
											 orientation );
                    }
                }
			}

			// Null tells CalculatePage that no further pass is needed.
			return null;
		}

		/// <summary>
		/// Only body-area pages apply group keep-together. Vertically, the result is the distance
		/// from the group's top to the page bottom. Example: CurrentBottom 1000 and top 940 give
		/// 60. Any case that does not move the group returns 0.
		/// </summary>
		internal override float KeepTogether( CompositionBase.Orientation orientation )
		{
            if (CompositionBase.PageArea.Body != composition.CurrentPageArea)
                return 0f;

            if (CompositionBase.Orientation.Vertical == orientation)
            {
                if (ShouldMoveToNextPage)
                {
                    return composition.CurrentBottom - Measurements.Top;
                }
            }
            else
            {
                base.KeepTogether(orientation);
            }

            return 0f;
		}

		/// <summary>
		/// Groups always proceed to rendering, so each child decides on its own in its
		/// RenderToPage.
		/// </summary>
		protected override bool ShouldRenderToPage(Measurement parentClipBorder)
		{
			return true;
		}

		/// <summary>
		/// A group has no visual of its own, so nothing is drawn behind its children.
		/// </summary>
		protected override void RenderBackground(Measurement parentClipBorder)
		{
		}

		/// <summary>
		/// The group must start on this page and continue past it, must not already be at the page
		/// top, must have no forced page break and must not already have been kept together.
		/// TopHeader then always moves it. FirstDetail moves it only when a visible first detail
		/// starts on this page or lies below it, meaning the header would stay here without its
		/// first detail.
		/// </summary>
		private bool ShouldMoveToNextPage
		{
			get
			{
				if (Measurement.Placement.Starts == Measurements.VerticalPosition(composition) 
					&& Measurements.Top != composition.CurrentTop
					&& !Measurements.HasForcedPageBreak
					&& !keptTogether)
				{
					if (GroupKeepTogether.TopHeader == groupKeepTogether)
					{
						return true;
					}
					else if (GroupKeepTogether.FirstDetail == groupKeepTogether && firstDetail != null && firstDetail.Measurements.Visible)
					{
						Measurement.Placement detailPlacement = firstDetail.Measurements.VerticalPosition(composition);
						return Measurement.Placement.Starts == detailPlacement || Measurement.Placement.Below == detailPlacement;
					}
				}

				return false;
			}
		}

		private GroupSection header;
		private GroupSection footer;
		private RenderingItem firstDetail;
		private RenderingItem lastDetail;

        /// <summary>
        /// Read from the header's source in the Header setter and None until a header is assigned.
        /// </summary>
        private GroupKeepTogether groupKeepTogether;

        private bool keptTogether = false;
	}
}

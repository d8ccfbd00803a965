/*
 * Abstract base for a node of the layout tree that wraps a report item, its parent and the shared
 * composition, and owns a Measurement of its position and size. Paging works by shifting items:
 * when items above or to the left grow or move to a later page, this item is moved down or right
 * by a matching amount, and the total shift is kept in DeltaY and DeltaX. CalculatePage first
 * corrects the origin from those prior items, then measures the item or releases its content.
 * RenderToPage draws it when it lands on the current page. Subclasses fill in the measuring and
 * drawing hooks.
 */
using System;
using System.Drawing;
using Telerik.Reporting.Drawing;
using Telerik.Reporting.ImageRendering.Borders;

namespace Telerik.Reporting.ImageRendering
{
	internal abstract class RenderingItem
	{
		#region Fields

		protected ReportItemBase		source;
		protected RenderingItem			parent;
		protected CompositionBase		composition;
		private   Measurement			measurements;
        /// <summary>
        /// Items laid out before this one in that direction; null means there are none and the
        /// origin is left as is.
        /// </summary>
        private   RenderingItemCollection renderingItemsAbove;
        private   RenderingItemCollection renderingItemsLeft;

		#endregion

		#region Object Overrides

		public override string ToString()
		{
			// Placeholder 7 (DeltaY) is printed before VS and VSO, so the arguments are not in
			// display order.
			string format = @"{0} (0x{1:X}) T={2} B={3} H={4} DY={7} VS={5} VSO={6}";

			return string.Format(format,
				((source != null) ? source.GetType().Name : GetType().Name),
				GetHashCode(),
				Measurements.Top, Measurements.Bottom, Measurements.Height,
				Measurements.VerticalState, Measurements.VerticalStateOffset, Measurements.DeltaY);
		}

		#endregion
	
		#region Constructor
		
        protected RenderingItem(ReportItemBase source, RenderingItem parent, CompositionBase composition)
        {
            this.source = source;
            this.parent = parent;
            this.composition = composition;
            
            this.measurements = new Measurement();
            // An item with no source counts as visible.
            this.measurements.Visible = this.source==null || this.source.Visible;
            
            if (null != source)
            {
                Style style = source.Style;
                Padding padding = style.Padding;
                
                // Each pad is border width plus padding on that side: a 1 px border with 4 px
                // padding gives 5.
                this.measurements.PadTop = (style.BorderWidth.Top + padding.Top).FPixels;
                this.measurements.PadBottom = (style.BorderWidth.Bottom + padding.Bottom).FPixels;
                
                this.measurements.PadLeft = (style.BorderWidth.Left + padding.Left).FPixels;
                this.measurements.PadRight = (style.BorderWidth.Right + padding.Right).FPixels;
            }
        }

		#endregion
	
		#region Properties
		
        internal ReportItemBase Source
		{
			get { return this.source; }
		}

		internal RenderingItem Parent
		{
			get { return this.parent; }
		}

		internal Measurement Measurements
		{
			get { return this.measurements; }
		}

		protected virtual RectangleF OriginalBounds
		{
			get
			{
				return RectangleF.Empty;
			}
		}

		internal virtual bool ShouldPageBreakAtStart
		{
			get { return false; }
		}

		internal virtual bool ShouldPageBreakAtEnd
		{
			get { return false; }
		}

		internal RenderingItemCollection RenderingItemsAbove
		{
			get { return this.renderingItemsAbove; }
			set { this.renderingItemsAbove = value; }
		}

		internal RenderingItemCollection RenderingItemsLeft
		{
			get { return this.renderingItemsLeft; }
			set { this.renderingItemsLeft = value; }
		}

		internal virtual bool Done
		{
			get 
			{ 
				// Once set, Done stays true until RestartContent clears it. An item is done when
				// its bottom is above CurrentTop, or exactly at it with non-zero height. Bottom
				// 500 at CurrentTop 500 is done with Height 20, but not with Height 0, so a
				// zero-height item at the page top is still laid out.
				if ( ! this.measurements.Done ) 
				{
					if ( this.measurements.Bottom < this.composition.CurrentTop ||
                         ( this.measurements.Bottom == this.composition.CurrentTop && this.measurements.Height != 0 ) )
                    {
                         this.measurements.Done = true;
                    }
                    else
						return false;
				}

				return true;
			}
		}

		#endregion

		#region Save/Restore State Methods

		internal virtual ItemState SaveState()
		{
			ItemState savedState = new ItemState();
			savedState.Save(this);

			return savedState;
		}

		internal virtual void RestartContent()
		{
			// Clears only the cached flag, so Done is worked out again on its next read.
			this.measurements.Done = false;
		}

		#endregion

		#region Methods

		/// <summary>
		/// Collapses the item to zero extent along the given orientation only.
		/// </summary>
		protected void AdjustHiddenItem(CompositionBase.Orientation orientation)
		{
            if (CompositionBase.Orientation.Vertical == orientation)
            {
                this.measurements.AdjustHeightTo(0);
            }
            else
            {
                this.measurements.AdjustWidthTo(0);
            }
        }

        internal virtual void NewVerticalPage()
        {
			// A pending move becomes TopOfPage, so AdjustOriginFromItemsAbove pins the item to the
			// new page's top. The deltas are reset because they track shifts within one page.
			if ( Measurement.State.MoveToTopOfNextPage == this.Measurements.VerticalState )
			{
				this.Measurements.VerticalState = Measurement.State.TopOfPage;
			}
			// reset delta properties
			this.Measurements.DeltaX				= 0;
			this.Measurements.DeltaY				= 0;
			this.Measurements.VerticalStateOffset	= 0;
        }

        internal virtual void NewHorizontalPage()
        {
            // reset delta properties
            this.Measurements.DeltaX = 0;
        }

		/// <summary>
		/// Writes Top and Height for vertical passes, or Left and Width for horizontal ones, which
		/// parents merge with AdjustBounds. Items already done or wholly above the page are not
		/// measured; their content is released instead.
		/// </summary>
		internal virtual void CalculatePage(CompositionBase.Orientation orientation, out float minimumCoordinate, out float distance)
		{
			this.AdjustOriginFromPriorItems(orientation);

			Measurement.Placement verticalPosition = this.Measurements.VerticalPosition(this.composition);

            if (! this.Done && verticalPosition != Measurement.Placement.Above)
            {
				this.CalculateItemMeasurement(orientation);
            }
			else
			{
				this.ReleaseContent();
			}

            if (CompositionBase.Orientation.Vertical == orientation)
            {
                minimumCoordinate = this.measurements.Top;
                distance = this.measurements.Height;
            }
            else
            {
                minimumCoordinate = this.measurements.Left;
                distance = this.measurements.Width;
            }
        }

        /// <summary>
        /// Calculates item measurements on the current page. 
        /// </summary>
		protected virtual void CalculateItemMeasurement(CompositionBase.Orientation orientation)
		{
		}

		internal virtual void RenderToPage(Measurement parentClipBorder)
		{
			// The PreRender event comes first and background and borders are drawn before the
			// content, so content paints over them.
			if (this.ShouldRenderToPage(parentClipBorder))
			{
				this.BeginRender(parentClipBorder);
                this.RenderBackground(parentClipBorder);
				this.Render(parentClipBorder);
                this.EndRender(parentClipBorder);
            }
        }

		protected virtual void BeginRender(Measurement parentClipBorder)
		{
			if ( null != this.source )
				this.source.RaisePreRender(EventArgs.Empty);
		}

		protected virtual void Render(Measurement parentClipBorder)
		{
		}

		protected virtual void EndRender(Measurement parentClipBorder)
		{
		}
		 
		protected virtual void RenderBackground(Measurement parentClipBorder)
		{
            // Uses source.Style, so it needs a source; ShouldRenderToPage guarantees one on the
            // RenderToPage path.
            RectangleF bounds = this.Measurements.Bounds;

            //get properties
            Style style = this.source.Style;

            //backgroundcolor
            using (Brush brush = new SolidBrush(style.BackgroundColor))
            {
                this.composition.Canvas.FillRectangle(brush, bounds);
            }

            //borders
            Border border = new Border(this);

			border.Draw(this.composition.Canvas, parentClipBorder);
		}

		protected void PageBreak(CompositionBase.Orientation orientation)
		{
            // Acts only on vertical breaks, and only when the item is neither wholly above nor
            // wholly below the current page.
            if (CompositionBase.Orientation.Vertical == orientation)
			{
				Measurement.Placement verticalPosition = this.measurements.VerticalPosition(this.composition);
                if (verticalPosition != Measurement.Placement.Above && verticalPosition != Measurement.Placement.Below)
				{
					this.MoveToNextPage(orientation);
				}
            }
        }

		internal virtual float KeepTogether(CompositionBase.Orientation orientation)
		{
            // Only body items are kept together. Moving requires that the item starts on this
            // page, is not already at the page top (moving it would gain nothing), fits in one
            // page height and has no forced break. The return value is always 0.
            if (CompositionBase.PageArea.Body != this.composition.CurrentPageArea) return 0;

            if (CompositionBase.Orientation.Vertical == orientation)
            {
				if	(  Measurement.Placement.Starts == this.measurements.VerticalPosition(this.composition)
					&& this.measurements.Top != this.composition.CurrentTop
					&& this.measurements.Height <= this.composition.CurrentHeight
					&& !this.measurements.HasForcedPageBreak )
				{
					this.MoveToNextPage(orientation);
				}
			}
			else
			{
				if ( Measurement.Placement.Starts == this.measurements.HorizontalPosition(this.composition)
					&& this.measurements.Width <= this.composition.CurrentWidth )
				{
					this.MoveToNextPage(orientation);
				}
			}

			return 0;
		}

		internal void MoveToNextPage(CompositionBase.Orientation orientation)
		{
            // Example: Top 900 with CurrentBottom 1000 moves the item by 100 and adds 100 to
            // DeltaY.
            float delta;
            if (CompositionBase.Orientation.Vertical == orientation)
			{
				// move the starting point down to the next page
				delta = this.composition.CurrentBottom - this.measurements.Top;
				this.MoveDown(delta);
				this.measurements.DeltaY += delta;
			}
            else
			{
				// move the starting point right to the next page
				delta = this.composition.CurrentRight - this.measurements.Left;
				this.MoveRight(delta);
				this.measurements.DeltaX += delta;
			}
		}

		internal virtual void MoveRight(float offset)
		{
			this.measurements.Left += offset;
		}

		internal virtual void MoveDown(float offset)
		{
			this.measurements.Top += offset;
		}

		internal void MoveDownTo(float position)
		{
			// Goes through MoveDown so overrides in subclasses also move their content.
			this.MoveDown(position - this.Measurements.Top);
		}

		internal void MoveRightTo(float position)
		{
			this.MoveRight(position - this.Measurements.Left);
        }

		protected virtual bool ShouldRenderToPage(Measurement parentClipBorder)
		{
			// The 0.0009 threshold skips collapsed items whose height is zero apart from float
			// rounding.
			return ( null != this.source ) && this.source.Visible 
				   && this.composition.HitsCurrentPage(this.measurements)
				   && this.measurements.Height > 0.0009;
		}

		protected virtual void ReleaseContent()
		{
		}

		internal void AdjustOriginFromPriorItems(CompositionBase.Orientation orientation)
		{
            if (CompositionBase.Orientation.Vertical == orientation)
            {
                this.AdjustOriginFromItemsAbove();
            }
            else
            {
                this.AdjustOriginFromItemsAtLeft();
            }
        }

        /// <summary>
        /// Restores the saved state first, then applies the adjustments on top of it; returns the
        /// adjustments passed in, which may be null.
        /// </summary>
        protected Adjustments RestoreAndAdjust(ItemState savedState, Adjustments adjustments, CompositionBase.Orientation orientation)
        {
            if (null != savedState)
            {
                savedState.Restore(this);
            }

            // If any adjustments, perform them now.
            if (adjustments != null && adjustments.Count > 0)
            {
                adjustments.Apply(orientation);
            }

            return adjustments;
        }

		private void AdjustOriginFromItemsAbove()
        {
			float delta;
			// Example: Top 40, CurrentTop 1000 and VerticalStateOffset 10 give a delta of 970, so
			// the top lands at 1010.
			if ( Measurement.State.TopOfPage == this.measurements.VerticalState
				|| Measurement.State.TopOfPageOutOfFlow == this.measurements.VerticalState )
			{
				// Adjust for starting above the top of a page. Move down to top of body, adding in VerticalStateOffset.
				// This is done to resurrect PageHeader/PageFooter OutOfFlow items.
				delta = this.composition.CurrentTop - this.measurements.Top + this.measurements.VerticalStateOffset;
				this.MoveDown(delta);
				this.measurements.DeltaY += delta;

				if ( Measurement.State.TopOfPageOutOfFlow == this.measurements.VerticalState )
				{
					// one-time only
					this.measurements.VerticalState = Measurement.State.OutOfFlow;
				}
				else if ( Measurement.State.TopOfPage == this.measurements.VerticalState )
				{
					this.measurements.VerticalState = Measurement.State.Normal;
				}
			}
			else
			{
				// Out-of-flow items above are ignored. Each gap is measured to a prior item's
				// unshifted bottom (Bottom - DeltaY). The item moves by the largest prior shift,
				// corrected so its smallest original gap is kept against that most-moved item. The
				// move is never less than the smallest prior shift. Example: A with DeltaY 0 and
				// gap 10, B with DeltaY 50 and gap 30 gives a move of 50 + 10 - 30 = 30, leaving
				// this item 10 below B's new bottom.
				if ( null != this.renderingItemsAbove )
				{
					float maxDeltaY = float.MinValue;
					float minDistanceAbove = float.MaxValue;
					float minDeltaY = float.MaxValue;
					float maxDistanceAbove = float.MaxValue;
                    for (int i = 0; i < this.renderingItemsAbove.Count; i++)
                    {
						Measurement priorMeasurements = this.renderingItemsAbove[i].Measurements;

						float distanceFromThisItem = this.Measurements.Top - (priorMeasurements.Bottom - priorMeasurements.DeltaY);
						if ( Measurement.State.OutOfFlow != priorMeasurements.VerticalState
							&& Measurement.State.TopOfPageOutOfFlow != priorMeasurements.VerticalState)
						{
							if ( priorMeasurements.DeltaY < minDeltaY )
							{
								minDeltaY = priorMeasurements.DeltaY;
							}

							if ( priorMeasurements.DeltaY > maxDeltaY )
							{
								maxDeltaY = priorMeasurements.DeltaY;
								maxDistanceAbove = distanceFromThisItem;
							}
							else if ( priorMeasurements.DeltaY == maxDeltaY )
							{
								maxDistanceAbove = Math.Min(maxDistanceAbove, distanceFromThisItem);
							}

							minDistanceAbove = Math.Min(minDistanceAbove, distanceFromThisItem);
						}
					}

					if ( maxDeltaY != float.MinValue )
					{
						// move down to eliminate the minimum space
						if ( minDistanceAbove<.01 || minDistanceAbove == float.MaxValue)
						{
							minDistanceAbove = 0;
						}

						if ( maxDistanceAbove<.01 || maxDistanceAbove == float.MaxValue)
						{
							maxDistanceAbove = 0;
						}

						// adjust to the one that we will actually move by.
						maxDeltaY += minDistanceAbove - maxDistanceAbove;

						// Don't move any less than the minimum need.
						if ( maxDeltaY < minDeltaY )
						{
							maxDeltaY = minDeltaY;
						}

						this.MoveDown(maxDeltaY);

						this.Measurements.DeltaY += maxDeltaY;
					}

					// The flow shift is applied first; the state stays MoveToTopOfNextPage until
					// NewVerticalPage turns it into TopOfPage.
					if ( Measurement.State.MoveToTopOfNextPage == this.Measurements.VerticalState )
					{
						delta = this.composition.CurrentBottom - this.Measurements.Top;

						this.MoveDown(delta);
						this.Measurements.DeltaY += delta;
					}
				}
			}
		}

		/// <summary>
		/// Horizontal counterpart of AdjustOriginFromItemsAbove, using DeltaX and right edges; here
		/// every prior item counts, with no out-of-flow filter.
		/// </summary>
		private void AdjustOriginFromItemsAtLeft()
		{
			if ( null == this.renderingItemsLeft )
				return;

			float maxDeltaX = float.MinValue;
			float minDeltaX = float.MaxValue;
			float minDistanceLeft = float.MaxValue;
			float maxDistanceLeft = float.MaxValue;

            for (int i = 0; i < this.renderingItemsLeft.Count; i++)
            {
				Measurement priorMeasurements = this.renderingItemsLeft[i].Measurements;

				float distanceFromThisItem = this.Measurements.Left - (priorMeasurements.Right - priorMeasurements.DeltaX);
				if ( priorMeasurements.DeltaX < minDeltaX )
				{
					minDeltaX = priorMeasurements.DeltaX;
				}

				if ( priorMeasurements.DeltaX > maxDeltaX )
				{
					maxDeltaX = priorMeasurements.DeltaX;
					maxDistanceLeft = distanceFromThisItem;
				}
				else if ( priorMeasurements.DeltaX == maxDeltaX )
				{
					maxDistanceLeft = Math.Min(maxDistanceLeft, distanceFromThisItem);
				}

				minDistanceLeft = Math.Min(minDistanceLeft, distanceFromThisItem);
			}

			if ( maxDeltaX != float.MinValue )
			{
				// move right to eliminate the minimum space
				if ( minDistanceLeft<.01 || minDistanceLeft == float.MaxValue)
				{
					minDistanceLeft = 0;
				}

				if ( maxDistanceLeft<.01 || maxDistanceLeft == float.MaxValue)
				{
					maxDistanceLeft = 0;
				}

				// adjust to the one that we will actually move by.
				maxDeltaX += minDistanceLeft - maxDistanceLeft;

				// Don't move any less than the minimum need.
				if ( maxDeltaX < minDeltaX )
				{
					maxDeltaX = minDeltaX;
				}

				this.MoveRight(maxDeltaX);

				this.Measurements.DeltaX += maxDeltaX;
			}
		}

		// Adjust the bounds to encompass the child item.
		protected static void AdjustBounds(float childMinimumCoordinate, float childDistance, 
				ref float minimumCoordinate, ref float distance)
		{
			// float.MaxValue marks "no coordinate yet" for both the child and the running bounds.
			// Example: bounds (100, 50) and child (80, 40) give minimum 80 and distance 70, since
			// the child's end at 120 stays inside the span from 80 to 150.
			if ( float.MaxValue != childMinimumCoordinate )
			{
				if ( float.MaxValue == minimumCoordinate )
				{
					// first item
					minimumCoordinate = childMinimumCoordinate;
					distance = childDistance;
				}
				else
				{
					if ( childMinimumCoordinate < minimumCoordinate )
					{
						distance += minimumCoordinate - childMinimumCoordinate;
						minimumCoordinate = childMinimumCoordinate;
					}

					float maximumDelta = childMinimumCoordinate + childDistance - minimumCoordinate;
					if ( maximumDelta > distance )
					{
						distance = maximumDelta;
					}
				}
			}
		}
		#endregion
	}
}

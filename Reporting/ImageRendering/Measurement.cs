/*
 * Layout record for one rendering item: its box position and size, padding that defines a client
 * area, running totals of size changes in DeltaX and DeltaY, packed status flags, and a vertical
 * flow state. HorizontalPosition and VerticalPosition classify the box against the composition's
 * current page window, and paging code uses the result to decide whether to lay out, move, keep
 * together or release an item. Comparison uses Left only, which is how containers order their
 * children from left to right.
 */
using System;
using System.Drawing;

namespace Telerik.Reporting.ImageRendering
{
    internal class Measurement : IComparable< Measurement >
    {
        /// <summary>
        /// HorizontalPosition returns AtRight, AtLeft, InPage or Across; VerticalPosition returns
        /// Above, Below, InPage, Starts, Ends or Across; Unknown is returned by neither.
        /// </summary>
        internal enum Placement
        {
            Unknown, Above, InPage, Below, Starts, Across, Ends, AtLeft, AtRight
        }
        /// <summary>
        /// Group code treats OutOfFlow and TopOfPageOutOfFlow as outside normal flow.
        /// </summary>
        internal enum State
        {
            Unknown,
            Normal,
            TopOfPage,
            MoveToTopOfNextPage,
            OutOfFlow,
            TopOfPageOutOfFlow
        }

        /// <summary>
        /// The flags share one field so InternalState can save and restore all of them as a single
        /// uint.
        /// </summary>
        [ Flags() ]
        private enum StatusFlags 
        {
            Done = 1,
            Visible = 2,
            HasForcedPageBreak = 4
        }

        internal float Left
        {
            get { return left; }
            set { left = value; }
        }

        /// <summary>
        /// Right and Bottom are derived from position and size and have no setters; the box moves
        /// through Left and Top.
        /// </summary>
        internal float Right
        {
            get { return left + width; }
        }

        internal float Top
        {
            get { return top; }
            set { top = value; }
        }

        internal float Bottom
        {
            get { return top + height; }
        }

        internal float Width
        {
            get { return width; }
            set { width = value; }
        }

        internal float Height
        {
            get { return height; }
            set { height = value; }
        }

        internal RectangleF Bounds
        {
            get
            {
                return new RectangleF(left, top, width, height);
            }
            set
            {
                left = value.Left;
                top = value.Top;
                width = value.Width;
                height = value.Height;
            }
        }

        /// <summary>
        /// DeltaX and DeltaY accumulate size changes made through AdjustWidthTo and AdjustHeightTo,
        /// and callers also add position shifts to them directly.
        /// </summary>
        internal float DeltaX
        {
            get { return deltaX; }
            set { deltaX = value; }
        }

        internal float DeltaY
        {
            get { return deltaY; }
            set { deltaY = value; }
        }

        internal float PadTop
        {
            get { return padTop; }
            set { padTop = value; }
        }

        internal float PadBottom
        {
            get { return padBottom; }
            set { padBottom = value; }
        }

        internal float PadLeft
        {
            get { return padLeft; }
            set { padLeft = value; }
        }

        internal float PadRight
        {
            get { return padRight; }
            set { padRight = value; }
        }

        /// <summary>
        /// Client sizes are not clamped, so padding larger than the box gives a negative value.
        /// </summary>
        internal float ClientWidth
        {
            get { return width - padLeft - padRight; }
        }

        internal float ClientHeight
        {
            get { return height - padTop - padBottom; }
        }

        internal RectangleF ClientRectangle
        {
            get { return new RectangleF(left + padLeft, top + padTop, ClientWidth, ClientHeight); }
        }

        internal bool Done
        {
            get { return GetStatus(StatusFlags.Done); }
            set { SetStatus(StatusFlags.Done, value); }
        }

        internal bool Visible
        {
            get { return GetStatus(StatusFlags.Visible); }
            set { SetStatus(StatusFlags.Visible, value); }
        }

        internal bool HasForcedPageBreak
        {
            get { return GetStatus(StatusFlags.HasForcedPageBreak); }
            set { SetStatus(StatusFlags.HasForcedPageBreak, value); }
        }

        /// <summary>
        /// Raw flag bits used by ItemState; the setter stores any value without checking it.
        /// </summary>
        internal uint InternalState
        {
            get { return (uint)statusFlags; }
            set { statusFlags = (StatusFlags)value; }
        }

        internal State VerticalState
        {
            get { return verticalState; }
            set { verticalState = value; }
        }

        public float VerticalStateOffset
        {
            get { return verticalStateOffset; }
            set { verticalStateOffset = value; }
        }

        /// <summary>
        /// Only Left is compared, so items with equal Left compare as 0, and Array.Sort, which is
        /// not stable, may put them in any order. A null argument throws.
        /// </summary>
        public int CompareTo(Measurement measurement)
        {
            return left.CompareTo(measurement.left);
        }

        /// <summary>
        /// The change is added to DeltaX before the width is replaced. Example: width 100 set to
        /// 130 adds 30 to DeltaX.
        /// </summary>
        internal void AdjustWidthTo(float width)
        {
            deltaX += width - this.width;
            this.width = width;
        }

        internal void AdjustHeightTo(float height)
        {
            DeltaY += height - this.height;
            this.height = height;
        }

        /// <summary>
        /// AtRight when Left is at or past CurrentRight; AtLeft when Right is before CurrentLeft,
        /// or exactly on it with non-zero width; a zero-width box on that edge counts as InPage. A
        /// box fully inside is InPage, and any other overlap is Across. Example: window 0 to 800
        /// with Left 700 and Width 200 gives Across.
        /// </summary>
        internal Placement HorizontalPosition(CompositionBase composition)
        {
            float thisLeft = left;
            float thisRight = Right;

            if (thisLeft >= composition.CurrentRight)
            {
                return Placement.AtRight;
            }
            else
            {
                if (thisRight < composition.CurrentLeft)
                {
                    return Placement.AtLeft;
                }
                else
                {
                    if (thisRight == composition.CurrentLeft)
                    {
                        if (0 != width)
                        {
                            return Placement.AtLeft;
                        }

                        return Placement.InPage;
                    }
                    else
                    {
                        if ((composition.CurrentLeft <= thisLeft) && (thisRight <= composition.CurrentRight))
                        {
                            return Placement.InPage;
                        }

                        return Placement.Across;
                    }
                }
            }
        }

        /// <summary>
        /// Above when Bottom is before CurrentTop, or on it with non-zero height, while a
        /// zero-height box on that edge is InPage. Below when Top is at or past CurrentBottom;
        /// InPage when fully inside; Ends when it starts above and ends inside; Starts when it
        /// starts inside and runs past the bottom; Across when it starts above and ends below.
        /// Example: window 1000 to 2000 with Top 1900 and Height 300 gives Starts.
        /// </summary>
        internal Placement VerticalPosition(CompositionBase composition)
        {
            float thisTop = top;
            float thisBottom = Bottom;

            if (thisBottom < composition.CurrentTop)
            {
                return Placement.Above;
            }
            else
            {
                if (thisBottom == composition.CurrentTop)
                {
                    if (0 != height)
                    {
                        return Placement.Above;
                    }

                    return Placement.InPage;
                }
                else
                {
                    if (thisTop >= composition.CurrentBottom)
                    {
                        return Placement.Below;
                    }
                    else
                    {
                        if ((composition.CurrentTop <= thisTop) && (thisBottom <= composition.CurrentBottom))
                        {
                            return Placement.InPage;
                        }
                        else
                        {
                            if (thisBottom <= composition.CurrentBottom)
                            {
                                return Placement.Ends;
                            }
                            else
                            {
                                if (composition.CurrentTop <= thisTop)
                                {
                                    return Placement.Starts;
                                }
                            }
                            return Placement.Across;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// True when any of the given bits is set.
        /// </summary>
        private bool GetStatus(StatusFlags flags)
        {
            return (0 != (statusFlags & flags));
        }

        /// <summary>
        /// Sets or clears only the given bits and leaves the other flags unchanged.
        /// </summary>
        private void SetStatus(StatusFlags flags, bool value)
        {
            if (value)
            {
                statusFlags |= flags;
            }
            else
            {
                statusFlags &= ~flags;
            }
        }

        private float left = 0;
        private float top = 0;
        private float width = 0;
        private float height = 0;
        private float deltaX = 0;
        private float deltaY = 0;
        private float padTop = 0;
        private float padBottom = 0;
        private float padLeft = 0;
        private float padRight = 0;

        private StatusFlags statusFlags = 0;
        /// <summary>
        /// With no initializer this is Unknown, the enum's first member.
        /// </summary>
        private State verticalState;
        private float verticalStateOffset;
    }
}

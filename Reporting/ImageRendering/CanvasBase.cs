/*
 * Defines the drawing surface that report rendering talks to: abstract primitives for text, lines,
 * rectangles, polygons and images, which subclasses send to a concrete output, plus shared helpers
 * built on them. Callers pass positions in the composition's own coordinates. The subclasses map
 * those positions to the physical page through the CompositionBase given to the constructor. The
 * nested Font bundles a GDI+ font, a brush and a StringFormat taken from a report Style, and
 * MeasureString uses it with the current Graphics. Graphics must be set before DrawingArea or
 * MeasureString is used on this base class.
 */
using System;
using System.Drawing;
using Telerik.Reporting;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.ImageRendering
{
	/// <summary>
	/// Graphics adapter interface, wraps System.Drawing.Graphics class
	/// </summary>
	abstract class CanvasBase
	{
		/// <summary>
		/// Draw String
		/// </summary>
		abstract internal void DrawString( string s, Font font, RectangleF rectangle);
		/// <summary>
		/// Draw line
		/// </summary>
		abstract internal void DrawLine( Pen pen, PointF pt1, PointF pt2);
		/// <summary>
		/// Draw rectangle
		/// </summary>
		abstract internal void DrawRectangle( Pen pen, RectangleF rect);

		/// <summary>
		/// Fill rectangle
		/// </summary>
		abstract internal void FillRectangle( Brush brush, RectangleF destRect);

		/// <summary>
		/// Draw polygon
		/// </summary>
		abstract internal void DrawPolygon( Pen pen, System.Drawing.PointF[] points );

		/// <summary>
		/// Fill polygon
		/// </summary>
		abstract internal void FillPolygon( Brush brush, System.Drawing.PointF[] points );
		/// <summary>
		/// Draw image
		/// </summary>
		abstract internal void DrawImage(Image bitmap, RectangleF destRect);
		/// <summary>
		/// Draw image
		/// </summary>
		abstract internal void DrawImage(Image bitmap, RectangleF destRect, RectangleF srcRect);

		/// <summary>
		/// Draws the bitmap at its own pixel size inside destRect; the image-sizing helper below
		/// uses it for AutoSize and ActualSize.
		/// </summary>
		abstract internal void DrawImageUnscaled(Image bitmap, RectangleF destRect);

		protected CanvasBase(CompositionBase composition)
		{
			this.composition = composition;
		}

		/// <summary>
		/// Shared with the subclasses, which translate every coordinate through it; the sizing
		/// helper also reaches back through it to its Canvas.
		/// </summary>
		public CompositionBase composition;

		/// <summary>
		/// Receives the usable area already offset by the page margins and clips all later drawing
		/// to it, so the value is not translated again here.
		/// </summary>
		internal virtual RectangleF DrawingArea
		{
			set
			{
				using (Region clip = new Region(value))
				{
					graphics.Clip = clip;
				}
			}
		}

		/// <summary>
		/// Null until a composition assigns it; SendPhysicalPages sets it back to null after a page
		/// is sent.
		/// </summary>
		protected Graphics graphics = null;

		internal Graphics Graphics
		{
			get
			{
				return this.graphics;
			}

			set
			{
				this.graphics = value;
			}
		}


		/// <summary>
		/// Text settings derived once from a Style: the font and colour brush come from the style,
		/// and the StringFormat carries alignment, wrapping and direction flags. DrawString and
		/// MeasureString both use the same StringFormat, so measured and drawn text lay out the
		/// same way.
		/// </summary>
		internal class Font
		{
			public Brush GdiBrush
			{
				get
				{
					return gdiBrush;
				}
			}
			internal System.Drawing.Font GdiFont
			{
				get
				{
					return gdiFont;
				}
			}
			internal StringFormat StringFormat
			{
				get
				{
					return stringFormat;
				}
			}
			internal bool RightToLeft
			{
				get
				{
					return directionRightToLeft;
				}
				set
				{
					// Only a real change rewrites the flag on the shared StringFormat.
					if (directionRightToLeft != value)
					{
						directionRightToLeft = value;
						SetStringFormatFlags(stringFormat, directionRightToLeft, StringFormatFlags.DirectionRightToLeft);
					}
				}
			}
			internal bool WordWrap
			{
				get 
				{
					return !noWrap;
				}
				set
				{
					// Stored inverted as noWrap, which maps straight onto
					// StringFormatFlags.NoWrap; because noWrap starts as true, a new Font does not
					// wrap until WordWrap is set to true.
					bool newNoWrap = !value;
					if (noWrap != newNoWrap)
					{
						noWrap = newNoWrap;
						SetStringFormatFlags(stringFormat, noWrap, StringFormatFlags.NoWrap);
					}
				}			
			}

			Brush gdiBrush;
			System.Drawing.Font gdiFont;
			StringFormat stringFormat;


			/// <summary>
			/// The constructor sets this to false before the StringFormat is built, so the vertical
			/// direction flag is cleared and the line alignment below uses the false branch.
			/// </summary>
			bool writingModeTopToBottom = true;
			bool directionRightToLeft = false;
			bool noWrap = true;
			private StringFormat CreateStringFormat(Style style)
			{
				StringFormat format = new StringFormat(StringFormat.GenericDefault);

				format.Alignment = TextStringAlignment(style);
				format.LineAlignment = LineStringAlignment(style);
				// Starts from the generic default with NoWrap cleared and LineLimit added, so only
				// whole lines that fit are laid out; the calls below then set direction, vertical
				// writing and wrapping from the fields.
				format.FormatFlags = format.FormatFlags & ~StringFormatFlags.NoWrap | StringFormatFlags.LineLimit;
				SetStringFormatFlags(format, directionRightToLeft, StringFormatFlags.DirectionRightToLeft);
				SetStringFormatFlags(format, writingModeTopToBottom, StringFormatFlags.DirectionVertical);
				SetStringFormatFlags(format, noWrap, StringFormatFlags.NoWrap);
				format.Trimming = StringTrimming.Character;

				return format;
			}

			/// <summary>
			/// Adds the flags when set is true and removes them otherwise, leaving all other flags
			/// unchanged.
			/// </summary>
			private void SetStringFormatFlags(StringFormat stringFormat, bool set, StringFormatFlags flags)
			{
				if (set)
				{
					stringFormat.FormatFlags = stringFormat.FormatFlags | flags;
				}
				else
				{
					stringFormat.FormatFlags = stringFormat.FormatFlags & ~flags;
				}
			}

			/// <summary>
			/// Center maps to Center and Right to Far; Left and any other value fall back to Near.
			/// </summary>
			private StringAlignment TextStringAlignment(Style style)
			{
				switch (style.TextAlign)
				{
					case HorizontalAlign.Center:
						return StringAlignment.Center;
					case HorizontalAlign.Right:
						return StringAlignment.Far;
				}
				return StringAlignment.Near;
			}
			/// <summary>
			/// With writingModeTopToBottom false, as the constructor leaves it, Middle gives
			/// Center, Bottom gives Far, and Top or any other value gives Near; when the field is
			/// true, the Bottom and default results swap.
			/// </summary>
			private StringAlignment LineStringAlignment(Style style)
			{
				switch (style.VerticalAlign)
				{
					case VerticalAlign.Middle:
						return StringAlignment.Center;
					case VerticalAlign.Bottom:
						return writingModeTopToBottom ? StringAlignment.Near : StringAlignment.Far;
				}
				return writingModeTopToBottom ? StringAlignment.Far : StringAlignment.Near;
			}

			internal Font(Style style)
			{
				this.writingModeTopToBottom = false;
				this.directionRightToLeft = false;
				gdiFont = (System.Drawing.Font)style.Font;
				stringFormat = CreateStringFormat(style);
				gdiBrush = new SolidBrush(style.Color);
			}
		}

		/// <summary>
		/// Virtual so a canvas can supply its own Font object; the base returns a Font built from
		/// the style.
		/// </summary>
		internal virtual Font CreateFont(Style style)
		{
			return new Font(style);
		}

		/// <summary>
		/// Maps an ImageSizeMode to one of the drawing primitives, calling them on the
		/// composition's current canvas; sizing values not listed draw nothing.
		/// </summary>
		internal void DrawImage(Image bitmap, RectangleF destRect, ImageSizeMode sizing)
		{
			switch (sizing)
			{
				case ImageSizeMode.AutoSize:
				case ImageSizeMode.ActualSize:
					this.composition.Canvas.DrawImageUnscaled(bitmap, destRect);
					break;
				case ImageSizeMode.CenterImage:
					{
						// CenterImage takes the middle of a bitmap larger than the frame. For
						// example, a 300 px wide bitmap in a 200 wide frame gives offset 50 and
						// width 200. A smaller bitmap gives offset 0, uses the whole bitmap as
						// the source and is drawn unscaled in the middle of the frame.
						float srcOffsetX = System.Math.Max(0, (bitmap.Width - destRect.Width) / 2);
						float srcOffsetY = System.Math.Max(0, (bitmap.Height - destRect.Height) / 2);
						RectangleF srcRect = new RectangleF( srcOffsetX, srcOffsetY,
							System.Math.Min(bitmap.Width, destRect.Width),
							System.Math.Min(bitmap.Height, destRect.Height));
						// Centres the possibly smaller source size inside the frame and shrinks
						// the frame to it, so the bitmap is not stretched.
						destRect.X += (destRect.Width - srcRect.Width) / 2;
						destRect.Y += (destRect.Height - srcRect.Height) / 2;
						destRect.Size = srcRect.Size;
						this.composition.Canvas.DrawImage(bitmap, destRect, srcRect);
					}
					break;
				case ImageSizeMode.StretchImage:
					this.composition.Canvas.DrawImage(bitmap, destRect);
					break;
				case ImageSizeMode.ZoomImage:
				{
					// Uses the smaller of the two scale factors so the whole bitmap fits with its
					// aspect ratio kept, then centres it. For example, a 400 by 200 bitmap in a
					// 200 by 200 frame gives ratio 0.5, a size of 200 by 100 and a vertical offset
					// of 50.
					float ratioX = destRect.Width / bitmap.Width;
					float ratioY = destRect.Height / bitmap.Height;
					float ratio = System.Math.Min(ratioX, ratioY);
					float width = ratio * bitmap.Width;
					float height = ratio * bitmap.Height;

					destRect.X += (destRect.Width - width) / 2;
					destRect.Y += (destRect.Height - height) / 2;
					destRect.Width = width;
					destRect.Height = height;
					this.composition.Canvas.DrawImage(bitmap, destRect);
				}
					break;
			}
		}

		/// <summary>
		/// Discards the fitted character and line counts.
		/// </summary>
		internal SizeF MeasureString(string text, Font font, SizeF layoutArea)
		{
			int charactersFitted, linesFilled;
			return MeasureString(text, font, layoutArea, out charactersFitted, out linesFilled);
		}
		/// <summary>
		/// Measures with the same font and StringFormat that DrawString uses, on the currently
		/// assigned Graphics, so Graphics must be set first.
		/// </summary>
		internal SizeF MeasureString(string text, Font font, SizeF layoutArea, out int charactersFitted, out int linesFilled)
		{
			return graphics.MeasureString(text, font.GdiFont, layoutArea, font.StringFormat, out charactersFitted, out linesFilled);
		}
	}
}

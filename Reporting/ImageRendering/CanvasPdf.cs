/*
 * Sends drawing to the PDF graphics of a CompositionPdf, which the constructor requires by casting
 * the composition. Each call first translates positions to the physical page, as the GDI canvas
 * does. It then multiplies positions and sizes by scaleX and scaleY through ToPoints before
 * drawing, so a 100 by 40 rectangle becomes 75 by 30.
 */
using System.Drawing;
using Telerik.Reporting.ImageRendering;

namespace Telerik.Reporting.ImageRendering
{
	/// <summary>
	/// PDF drawing functions
	/// </summary>
	class CanvasPdf : CanvasBase
	{
		internal override RectangleF DrawingArea
		{
			set
			{
				// Clips only when both the PDF document and its graphics exist; otherwise the new
				// area is ignored.
				if(compositionPdf.PdfDocument != null && null != compositionPdf.PdfGraphics)
				{
					RectangleF dr = ToPoints(value);
					compositionPdf.PdfGraphics.SetClip(dr);
				}
			}
		}

		public CanvasPdf(CompositionBase composition) : base(composition)
		{
			compositionPdf = (CompositionPdf)composition;
		}

		internal override void DrawLine(Pen pen, PointF pt1, PointF pt2)
		{
			pt1 = composition.PointToPhysicalPage(pt1);
			pt2 = composition.PointToPhysicalPage(pt2);
			pt1 = ToPoints(pt1);
			pt2 = ToPoints(pt2);
			compositionPdf.PdfGraphics.DrawLine(pen, pt1, pt2);
		}

		internal override void DrawRectangle(Pen pen, RectangleF rect)
		{
			rect = composition.RectangleToPhysicalPage(rect);
			rect = ToPoints(rect);
			compositionPdf.PdfGraphics.DrawRectangle(pen, rect);
		}

		internal override void FillRectangle(Brush brush, RectangleF destRect)
		{
			destRect = composition.RectangleToPhysicalPage(destRect);
			destRect = ToPoints(destRect);
			compositionPdf.PdfGraphics.FillRectangle(brush, destRect);
		}

		internal override void DrawPolygon(Pen pen, PointF[] points)
		{
			// Translation writes back into the caller's array, while ToPoints returns a new array
			// for the scaling step.
			for (int i = 0; i < points.Length; i++)
				points[i] = composition.PointToPhysicalPage(points[i]);
			points = ToPoints(points);
			compositionPdf.PdfGraphics.DrawPolygon(pen, points);
		}

		internal override void FillPolygon(Brush brush, PointF[] points)
		{
			for (int i = 0; i < points.Length; i++)
				points[i] = composition.PointToPhysicalPage(points[i]);
			points = ToPoints(points);
			compositionPdf.PdfGraphics.FillPolygon(brush, points);
		}

		internal override void DrawString(string s, Font font, RectangleF rectangle)
		{
			rectangle = composition.RectangleToPhysicalPage(rectangle);
			rectangle = ToPoints(rectangle);
			compositionPdf.PdfGraphics.DrawString(s, font.GdiFont, font.GdiBrush, rectangle, font.StringFormat);
		}

		internal override void DrawImage(Image bitmap, RectangleF rect)
		{
			rect = composition.RectangleToPhysicalPage(rect);
			rect = ToPoints(rect);
			compositionPdf.PdfGraphics.DrawImage(bitmap, rect);
		}

		internal override void DrawImage(Image bitmap, RectangleF destRect, RectangleF srcRect)
		{
			destRect = composition.RectangleToPhysicalPage(destRect);
			destRect = ToPoints(destRect);
			// srcRect is passed unscaled, in bitmap coordinates.
			compositionPdf.PdfGraphics.DrawImage(bitmap, destRect, srcRect);
		}

		internal override void DrawImageUnscaled(Image bitmap, RectangleF destRect)
		{
			// Rounds to whole units before scaling, then caps the size at the bitmap's pixel size.
			// For example, a 200 by 100 frame becomes 150 by 75, and a 120 by 90 bitmap then gives
			// 120 by 75. The whole bitmap is passed with no source rectangle.
			destRect = Rectangle.Round(composition.RectangleToPhysicalPage(destRect));
			destRect = ToPoints(destRect);

			float w = System.Math.Min(bitmap.Width, destRect.Width);
			float h = System.Math.Min(bitmap.Height, destRect.Height);
			destRect.Width = (int)w;
			destRect.Height = (int)h;
			compositionPdf.PdfGraphics.DrawImage(bitmap, destRect);
		}

		/// <summary>
		/// Scales location and size by the same factors so shapes keep their proportions in the
		/// output.
		/// </summary>
		private RectangleF ToPoints(RectangleF rect)
		{
			rect.X *= scaleX;
			rect.Y *= scaleY;
			rect.Width *= scaleX;
			rect.Height *= scaleY;
			return rect;
		}
		private PointF[] ToPoints(PointF[] points)
		{
			PointF[] newPoints = new PointF[points.Length];
			for (int i = 0; i < points.Length; i++)
				newPoints[i] = ToPoints(points[i]);
			return newPoints;
		}
		private PointF ToPoints(PointF point)
		{
			point.X *= scaleX;
			point.Y *= scaleY;
			return point;
		}

		/// <summary>
		/// Applied to both axes by every ToPoints overload.
		/// </summary>
		float scaleX = .75f;
		float scaleY = .75f;
		CompositionPdf compositionPdf;

	}
}

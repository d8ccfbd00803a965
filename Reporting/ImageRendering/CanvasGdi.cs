/*
 * Draws onto the GDI+ Graphics held by the base canvas. Before drawing, it translates every
 * position into physical page coordinates through the composition, while sizes are passed
 * unchanged.
 */
using System.Drawing;

namespace Telerik.Reporting.ImageRendering
{
	class CanvasGdi : CanvasBase
	{
		public CanvasGdi(CompositionBase composition) : base(composition) { }

		internal override void DrawString(string s, Font font, RectangleF rectangle)
		{			
			graphics.DrawString(s, font.GdiFont, font.GdiBrush, composition.RectangleToPhysicalPage(rectangle), font.StringFormat);
		}

		internal override void DrawLine(Pen pen, PointF pt1, PointF pt2)
		{
			graphics.DrawLine(pen,
				composition.PointToPhysicalPage(pt1),
				composition.PointToPhysicalPage(pt2));
		}

		internal override void DrawRectangle(Pen pen, RectangleF rect)
		{
			rect = composition.RectangleToPhysicalPage(rect);
			graphics.DrawRectangle(pen, rect.Left, rect.Top, rect.Width, rect.Height);
		}

		internal override void FillRectangle(Brush brush, RectangleF destRect)
		{
			graphics.FillRectangle(brush, composition.RectangleToPhysicalPage(destRect));
		}

		internal override void DrawPolygon(Pen pen, PointF[] points)
		{
			// Overwrites the caller's array with the translated points before drawing.
			for (int i = 0; i < points.Length; i++)
				points[i] = composition.PointToPhysicalPage(points[i]);

			graphics.DrawPolygon(pen, points);
		}

		internal override void FillPolygon(Brush brush, PointF[] points)
		{
			// As in DrawPolygon, the caller's points are replaced in place.
			for (int i = 0; i < points.Length; i++)
				points[i] = composition.PointToPhysicalPage(points[i]);
			
			graphics.FillPolygon(brush, points);
		}

		internal override void DrawImage(Image bitmap, RectangleF destRect)
		{
			graphics.DrawImage(bitmap, composition.RectangleToPhysicalPage(destRect));
		}

		/// <summary>
		/// Only the destination is translated; srcRect stays in bitmap pixels.
		/// </summary>
		internal override void DrawImage(Image bitmap, RectangleF destRect, RectangleF srcRect)
		{
			graphics.DrawImage(bitmap,
				composition.RectangleToPhysicalPage(destRect),
				srcRect, GraphicsUnit.Pixel);
		}

		internal override void DrawImageUnscaled(Image bitmap, RectangleF destRect)
		{
			// GDI+ uses integer math
			// to draw images without scaling the bitmap should correspond exactly to integer pixels
			Rectangle r = Rectangle.Round(composition.RectangleToPhysicalPage(destRect));
			// Caps the drawn size at both the bitmap size and the frame size, truncated to whole
			// pixels. For example, a 50 by 40 bitmap in a 100 by 100 frame at 10.4, 20.6 is drawn
			// at 10, 21 with size 50 by 40, using its top-left 50 by 40 pixels.
			float w = System.Math.Min(bitmap.Width, destRect.Width);
			float h = System.Math.Min(bitmap.Height, destRect.Height);
			r.Width = (int)w;
			r.Height = (int)h;
			graphics.DrawImage(bitmap, r, 0, 0, w, h, GraphicsUnit.Pixel);
		}
	}
}

/*
 * Border drawing for the image renderer: Draw reads one item's style and measured bounds and hands
 * each side to DrawSide, which creates a pen for that side and disposes it after the line is
 * drawn.
 */
using System.Drawing;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.ImageRendering.Borders
{
    /// <summary>
    /// Draws the borders of a rendering item through the canvas, one line for each side whose
    /// line type is not None, in that side's colour and width, inside the item's bounds.
    /// </summary>
    internal class Border
    {
        private RenderingItem item;

        internal Border(RenderingItem item)
        {
            this.item = item;
        }

        internal void Draw(CanvasBase canvas, Measurement parentClipBorder)
        {
            Style style = this.item.Source.Style;
            RectangleF bounds = this.item.Measurements.Bounds;
            // Half of each width is the inset that keeps a centred pen stroke inside the bounds;
            // e.g. a 2px left border on bounds starting at x=10 is drawn at x=11, covering 10 to
            // 12.
            float left = style.BorderWidth.Left.FPixels / 2;
            float top = style.BorderWidth.Top.FPixels / 2;
            float right = style.BorderWidth.Right.FPixels / 2;
            float bottom = style.BorderWidth.Bottom.FPixels / 2;

            DrawSide(canvas, style.BorderStyle.Left, style.BorderColor.Left, style.BorderWidth.Left,
                new PointF(bounds.Left + left, bounds.Top), new PointF(bounds.Left + left, bounds.Bottom));
            // Horizontal sides run the full width and vertical sides the full height, so corners
            // where two drawn sides meet are painted by both.
            DrawSide(canvas, style.BorderStyle.Top, style.BorderColor.Top, style.BorderWidth.Top,
                new PointF(bounds.Left, bounds.Top + top), new PointF(bounds.Right, bounds.Top + top));
            DrawSide(canvas, style.BorderStyle.Right, style.BorderColor.Right, style.BorderWidth.Right,
                new PointF(bounds.Right - right, bounds.Top), new PointF(bounds.Right - right, bounds.Bottom));
            DrawSide(canvas, style.BorderStyle.Bottom, style.BorderColor.Bottom, style.BorderWidth.Bottom,
                new PointF(bounds.Left, bounds.Bottom - bottom), new PointF(bounds.Right, bounds.Bottom - bottom));
        }

        private static void DrawSide(CanvasBase canvas, LineType lineType, Color color, Unit width, PointF from, PointF to)
        {
            if (LineType.None != lineType)
            {
                // The width is taken in pixels, so a 1pt border gives a pen of about 1.33 px.
                using (Pen pen = new Pen(color, width.FPixels))
                {
                    canvas.DrawLine(pen, from, to);
                }
            }
        }
    }
}

/*
 * Turns drawing calls in top-left point coordinates into PDF content-stream operators appended to
 * the page's shared Content builder. Each draw first writes its colour and line width through
 * SetPen or SetBrush. These return false for a fully transparent colour, and then nothing is
 * written. Coordinates pass through Point and Rect, which flip y against the page height. Text is
 * wrapped and measured with one shared GDI+ Graphics and names a standard font registered on the
 * document. Images are rasterised to RGB bytes, added to the document and placed with a
 * transformation matrix.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;

namespace Telerik.Reporting.ImageRendering.Pdf.Drawing
{
    /// <summary>
    /// Draws on a PDF page. Coordinates are in points from the top left of the page; a fully
    /// transparent pen or brush draws nothing.
    /// </summary>
    internal class PdfGraphics
    {
        /// <summary>
        /// Text is encoded to code page 1252 bytes to match the /WinAnsiEncoding that the
        /// document's font objects declare.
        /// </summary>
        private static readonly Encoding WinAnsi = Encoding.GetEncoding(1252);
        /// <summary>
        /// This Graphics over a 1x1 bitmap serves only for measuring text. Width locks on it
        /// because a GDI+ Graphics object must not be used from several threads at once.
        /// </summary>
        private static readonly Graphics Measure = Graphics.FromImage(new Bitmap(1, 1));

        /// <summary>
        /// The page supplies the height used to flip y and the document on which fonts and images
        /// are registered.
        /// </summary>
        private PdfPageDictionary page;
        /// <summary>
        /// This is the same builder as page.Content, so everything appended here is what Save
        /// writes for the page.
        /// </summary>
        private StringBuilder content;

        private PdfGraphics(PdfPageDictionary page)
        {
            this.page = page;
            this.content = page.Content;
        }

        public static PdfGraphics FromPdfPage(PdfPageDictionary page)
        {
            return new PdfGraphics(page);
        }

        /// <summary>
        /// Replaces the clip of the earlier SetClip call.
        /// </summary>
        public void SetClip(RectangleF rect)
        {
            // Q restores the state saved by the page's opening q or by the previous SetClip, which
            // drops the old clip. q saves the state again, and re W n sets the new clip without
            // painting. The Q that Save appends closes the last q.
            this.content.Append("Q q ").Append(Rect(rect)).Append(" re W n\n");
        }

        public void DrawLine(Pen pen, PointF pt1, PointF pt2)
        {
            if (this.SetPen(pen))
            {
                // m moves to the first point and l strokes to the second, using the width and
                // colour that SetPen has just written.
                this.content.Append(Point(pt1)).Append(" m ").Append(Point(pt2)).Append(" l S\n");
            }
        }

        public void DrawRectangle(Pen pen, RectangleF rect)
        {
            if (this.SetPen(pen))
            {
                this.content.Append(Rect(rect)).Append(" re S\n");
            }
        }

        public void FillRectangle(Brush brush, RectangleF rect)
        {
            if (this.SetBrush(brush))
            {
                // f fills with the non-stroking colour that SetBrush has just written.
                this.content.Append(Rect(rect)).Append(" re f\n");
            }
        }

        public void DrawPolygon(Pen pen, PointF[] points)
        {
            if (this.SetPen(pen))
            {
                // Path ends with h, so the stroke also draws the closing edge back to the first
                // point.
                this.content.Append(Path(points)).Append(" S\n");
            }
        }

        public void FillPolygon(Brush brush, PointF[] points)
        {
            if (this.SetBrush(brush))
            {
                this.content.Append(Path(points)).Append(" f\n");
            }
        }

        /// <summary>
        /// Breaks the text into lines that fit the rectangle's width, unless the format says
        /// NoWrap, and aligns them as the format says. With LineLimit only whole lines are drawn.
        /// Widths are measured with GDI+.
        /// </summary>
        public void DrawString(string s, System.Drawing.Font font, Brush brush, RectangleF rect, StringFormat format)
        {
            // An empty string or a transparent brush returns before any font work, and nothing is
            // appended.
            if (string.IsNullOrEmpty(s) || !this.SetBrush(brush))
            {
                return;
            }
            PdfFont pdfFont = new PdfFont(font);
            FontFamily family = font.FontFamily;
            float em = family.GetEmHeight(font.Style);
            // Line height and ascent scale the family's design units to the font size. For
            // example, size 10, em height 2048 and line spacing 2355 give 10 * 2355 / 2048 = 11.5
            // points per line.
            float lineHeight = pdfFont.Size * family.GetLineSpacing(font.Style) / em;
            float ascent = pdfFont.Size * family.GetCellAscent(font.Style) / em;
            // Without wrapping, the width limit is float.MaxValue, so lines break only at
            // newlines.
            bool wrap = 0 == (format.FormatFlags & StringFormatFlags.NoWrap);
            List<string> lines = BreakLines(s, font, wrap ? rect.Width : float.MaxValue);
            if (0 != (format.FormatFlags & StringFormatFlags.LineLimit))
            {
                // The 0.01 keeps a height that is an exact multiple of the line height from losing
                // a line to rounding. For example, height 34.5 with 11.5-point lines gives
                // floor(3.0009) = 3 rather than 2.
                int fitting = (int)Math.Floor((rect.Height + 0.01f) / lineHeight);
                if (fitting < lines.Count)
                {
                    lines.RemoveRange(fitting, lines.Count - fitting);
                }
            }

            // The leftover height decides where the first line's top goes: Near gives 0, Center
            // half of it, Far all of it. For example, 3 lines of 11.5 centred in a 50-point box
            // start 7.75 below the top. More lines than fit make the space negative and push the
            // text above rect.Top.
            float y = rect.Top + Offset(format.LineAlignment, rect.Height - lines.Count * lineHeight);
            // Registers the standard font on the document on first use and returns its resource
            // name.
            string fontName = this.page.Document.GetFontName(pdfFont.BaseFont);
            foreach (string line in lines)
            {
                // Each line is aligned on its own measured width, so centred lines of different
                // lengths each get their own x.
                float x = rect.Left + Offset(format.Alignment, rect.Width - Width(line, font));
                // Td places the baseline, so the origin is y plus the ascent, flipped by Point.
                // Each line has its own BT and ET, so Td positions from the page origin rather
                // than from the previous line.
                this.content.AppendFormat("BT /{0} {1} Tf {2} Td (", fontName, PdfPageDictionary.Format(pdfFont.Size), Point(new PointF(x, y + ascent)));
                // Characters outside code page 1252 become that encoding's fallback bytes. Reading
                // the bytes back as Latin-1 gives one char per byte, which Save writes out as the
                // same bytes. Escape then guards the delimiters of the string literal.
                this.content.Append(Escape(PdfDocument.Latin1.GetString(WinAnsi.GetBytes(line)))).Append(") Tj ET\n");
                y += lineHeight;
            }
        }

        public void DrawImage(Image image, RectangleF rect)
        {
            // The whole image, in pixels, is the source.
            this.DrawImage(image, rect, new RectangleF(0, 0, image.Width, image.Height));
        }

        /// <summary>
        /// Draws the source part of the image, over white, scaled into the rectangle.
        /// </summary>
        public void DrawImage(Image image, RectangleF destRect, RectangleF srcRect)
        {
            // The source size is truncated to whole pixels and held to at least 1 by 1, so a
            // source 0.6 pixels wide still gives one pixel column.
            int width = Math.Max(1, (int)srcRect.Width);
            int height = Math.Max(1, (int)srcRect.Height);
            byte[] rgb = new byte[width * height * 3];
            using (Bitmap part = new Bitmap(width, height))
            {
                using (Graphics graphics = Graphics.FromImage(part))
                {
                    // The part is cleared to white and only R, G and B are copied afterwards, so
                    // transparent pixels come out white.
                    graphics.Clear(Color.White);
                    graphics.DrawImage(image, new Rectangle(0, 0, width, height), srcRect, GraphicsUnit.Pixel);
                }
                // Bytes run row by row from the top, three per pixel, which is the sample order of
                // a PDF image. i keeps advancing across both loops.
                for (int y = 0, i = 0; y < height; y++)
                {
                    for (int x = 0; x < width; x++)
                    {
                        Color color = part.GetPixel(x, y);
                        rgb[i++] = color.R;
                        rgb[i++] = color.G;
                        rgb[i++] = color.B;
                    }
                }
            }
            // Each call adds a new image object, even for an image that was drawn before.
            string name = this.page.Document.AddImage(width, height, rgb);
            // The matrix scales the image's unit square to the destination size and moves it to
            // the destination's bottom-left corner in PDF coordinates, so the first source row
            // lands at the top.
            this.content.AppendFormat("q {0} 0 0 {1} {2} cm /{3} Do Q\n", PdfPageDictionary.Format(destRect.Width), PdfPageDictionary.Format(destRect.Height),
                Point(new PointF(destRect.Left, destRect.Bottom)), name);
        }

        private static List<string> BreakLines(string s, System.Drawing.Font font, float width)
        {
            List<string> lines = new List<string>();
            // CRLF becomes LF before splitting, so each line of the text starts a new paragraph.
            // An empty paragraph still adds an empty line and so keeps its height.
            foreach (string paragraph in s.Replace("\r\n", "\n").Split('\n'))
            {
                string line = null;
                // Splitting on single spaces turns runs of spaces into empty words, so the spaces
                // survive in the joined line.
                foreach (string word in paragraph.Split(' '))
                {
                    string candidate = (null == line) ? word : line + " " + word;
                    // The first word of a line is never measured, so a word wider than the limit
                    // sits alone on an overflowing line instead of being split. For example, with
                    // width 100, if "aa bb" measures 80 and "aa bb cc" measures 120, "aa bb" is
                    // emitted and "cc" starts the next line.
                    if (null != line && Width(candidate, font) > width)
                    {
                        lines.Add(line);
                        candidate = word;
                    }
                    line = candidate;
                }
                lines.Add(line);
            }
            return lines;
        }

        /// <summary>
        /// The width in points of a line of text, measured with GDI+ at 96 pixels per inch.
        /// </summary>
        private static float Width(string text, System.Drawing.Font font)
        {
            lock (Measure)
            {
                // GenericTypographic measures without the default format's extra padding. The
                // pixel width times 72 divided by the device's DpiX gives points.
                return Measure.MeasureString(text, font, PointF.Empty, StringFormat.GenericTypographic).Width * 72f / Measure.DpiX;
            }
        }

        private static float Offset(StringAlignment alignment, float space)
        {
            // Near and any other value give 0.
            return (StringAlignment.Center == alignment) ? space / 2 : (StringAlignment.Far == alignment) ? space : 0;
        }

        private bool SetPen(Pen pen)
        {
            Color color = pen.Color;
            // Only an alpha of exactly 0 skips the stroke. Any other alpha is written as the plain
            // RGB colour.
            if (0 == color.A)
            {
                return false;
            }
            // w and RG set the line width and the stroking colour. They stay in the graphics state
            // until later operators change them.
            this.content.AppendFormat("{0} w {1} RG ", PdfPageDictionary.Format(pen.Width), ColorText(color));
            return true;
        }

        private bool SetBrush(Brush brush)
        {
            SolidBrush solid = brush as SolidBrush;
            // Brushes other than SolidBrush fill with black.
            Color color = (null != solid) ? solid.Color : System.Drawing.Color.Black;
            if (0 == color.A)
            {
                return false;
            }
            this.content.Append(ColorText(color)).Append(" rg ");
            return true;
        }

        private static string ColorText(Color color)
        {
            // Each component is scaled to the range 0 to 1; for example, 255, 128, 0 gives "1
            // 0.502 0".
            return PdfPageDictionary.Format(color.R / 255f) + " " + PdfPageDictionary.Format(color.G / 255f) + " " + PdfPageDictionary.Format(color.B / 255f);
        }

        /// <summary>
        /// A point from the top left as PDF coordinates, whose origin is the bottom left.
        /// </summary>
        private string Point(PointF point)
        {
            // PDF's origin is at the bottom left, so y is measured down from the page height.
            return PdfPageDictionary.Format(point.X) + " " + PdfPageDictionary.Format(this.page.Height - point.Y);
        }

        private string Rect(RectangleF rect)
        {
            // re takes the lower-left corner and a positive size, so the rectangle's Bottom is
            // flipped. On a 792-high page, (10, 20, 100, 30) gives "10 742 100 30".
            return this.Point(new PointF(rect.Left, rect.Bottom)) + " " + PdfPageDictionary.Format(rect.Width) + " " + PdfPageDictionary.Format(rect.Height);
        }

        private string Path(PointF[] points)
        {
            StringBuilder path = new StringBuilder();
            for (int i = 0; i < points.Length; i++)
            {
                // The first point starts the subpath with m, each later point adds an edge with l,
                // and the final h closes it.
                path.Append(this.Point(points[i])).Append(0 == i ? " m " : " l ");
            }
            return path.Append("h").ToString();
        }

        private static string Escape(string text)
        {
            // Backslashes are doubled first so that the backslashes added before parentheses are
            // not doubled again.
            return text.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)");
        }
    }
}

/*
 * Tests for the PDF renderer and its drawing layer. The first test renders a data-bound report
 * through PdfReport and checks the raw file: header and trailer, page count, the cross-reference
 * byte offsets, the shown texts and one Flate-compressed image stream. The other tests drive
 * PdfGraphics on a single 100-high page through Draw, then inspect the content-stream text with
 * regexes (Lines, FirstX). They check wrapping, alignment, the flip from top-left to bottom-left
 * coordinates, and the choice of standard font names. One test checks hex stream decoding.
 */
using System;
using System.Drawing;
using System.Text;
using System.Text.RegularExpressions;
using Telerik.Reporting.ImageRendering.Pdf;
using Telerik.Reporting.ImageRendering.Pdf.Drawing;
using Telerik.Reporting.ImageRendering.Pdf.Filters;
using Xunit;
using static Reporting.Tests.TestReports;
using PdfReport = Telerik.Reporting.ImageRendering.PdfReport;
using Report = Telerik.Reporting.Report;

namespace Reporting.Tests
{
    public class PdfRenderingTests
    {
        /// <summary>
        /// A single-byte decoding turns each byte into one char, so the string indexes the regexes
        /// find are also byte offsets into bytes.
        /// </summary>
        private static readonly Encoding Latin1 = Encoding.GetEncoding(28591);

        [Fact]
        public void DataBoundPagesWithAPictureMakeAWellFormedPdf()
        {
            Report report = HtmlRenderingTests.SalesByRegion(200);

            Rendered rendered = Render(new PdfReport(), report);

            Assert.True(rendered.Result);
            Assert.Equal(new[] { "application/pdf" }, rendered.MimeTypes.ToArray());
            byte[] bytes = rendered.Bytes(0);
            string pdf = Latin1.GetString(bytes);
            Assert.StartsWith("%PDF-1.4", pdf);
            Assert.EndsWith("%%EOF\n", pdf);
            // Checks two pages in two ways: /Count in the page tree and two page objects.
            Assert.Contains("/Count 2", pdf);
            Assert.Equal(2, Regex.Matches(pdf, @"/Type /Page /").Count);

            // startxref gives the byte offset of the xref table. Each in-use entry's 10-digit
            // offset must point at the header of object i+1, so entries are checked in
            // object-number order starting at 1.
            int xref = int.Parse(Regex.Match(pdf, @"startxref\n(\d+)").Groups[1].Value);
            Assert.Equal("xref", pdf.Substring(xref, 4));
            MatchCollection offsets = Regex.Matches(pdf.Substring(xref), @"(\d{10}) 00000 n ");
            for (int i = 0; i < offsets.Count; i++)
            {
                Assert.StartsWith((i + 1) + " 0 obj", pdf.Substring(int.Parse(offsets[i].Groups[1].Value)));
            }

            foreach (string city in new[] { "(Albany) Tj", "(Boston) Tj", "(Portland) Tj", "(Seattle) Tj", "(West) Tj" })
            {
                Assert.Contains(city, pdf);
            }

            // Captures the image width, height and stream length. The stream data starts right
            // after the matched "stream\n", and image.Index is a byte offset because of the
            // single-byte decoding.
            Match image = Regex.Match(pdf, @"/Subtype /Image /Width (\d+) /Height (\d+) .*?/Length (\d+) >>\nstream\n");
            Assert.True(image.Success);
            byte[] data = new byte[int.Parse(image.Groups[3].Value)];
            Array.Copy(bytes, image.Index + image.Length, data, 0, data.Length);
            // The decompressed size is 8 × 6 × 3 = 144 bytes, which is three bytes per pixel for
            // the 8x6 picture.
            Assert.Equal(8 * 6 * 3, new FlateDecode().Decode(data, null).Length);
            Assert.Equal("8 6", image.Groups[1].Value + " " + image.Groups[2].Value);
            // No rectangle is stroked anywhere in the file.
            Assert.DoesNotContain(" re S", pdf);
        }

        [Fact]
        public void HexStreamsDecodeDigitsOfEitherCase()
        {
            // Whitespace between the digits is skipped, and upper- and lower-case hex digits
            // decode alike.
            Assert.Equal(new byte[] { 0x4A, 0xBF }, new ASCIIHexDecode().Decode(Encoding.ASCII.GetBytes("4a bF"), null));
        }

        /// <summary>
        /// The page height of 100 is the base of the y flip checked below. The helper returns the
        /// page's content stream as text.
        /// </summary>
        private static string Draw(Action<PdfGraphics> draw)
        {
            PdfPageDictionary page = new PdfDocument().AddPage();
            page.Height = 100;
            draw(PdfGraphics.FromPdfPage(page));
            return page.Content.ToString();
        }

        private static string[] Lines(string content)
        {
            // Each shown line is a Td move followed by a literal string and Tj. The non-greedy
            // capture stops at the first ") Tj".
            MatchCollection lines = Regex.Matches(content, @"Td \((.*?)\) Tj");
            string[] texts = new string[lines.Count];
            for (int i = 0; i < texts.Length; i++)
            {
                texts[i] = lines[i].Groups[1].Value;
            }
            return texts;
        }

        private static float FirstX(string content)
        {
            // Reads the x of the first Td after a Tf font selection. The invariant culture parses
            // "." as the decimal point, and the pattern only matches non-negative numbers.
            return float.Parse(Regex.Match(content, @"Tf ([\d.]+) [\d.]+ Td").Groups[1].Value, System.Globalization.CultureInfo.InvariantCulture);
        }

        [Fact]
        public void TextWrapsToTheWidthAndFollowsTheAlignment()
        {
            Font font = new Font("Arial", 12, GraphicsUnit.Pixel);
            RectangleF narrow = new RectangleF(10, 10, 60, 80);
            StringFormat near = new StringFormat();
            StringFormat far = new StringFormat { Alignment = StringAlignment.Far };
            StringFormat center = new StringFormat { Alignment = StringAlignment.Center };
            StringFormat noWrap = new StringFormat(StringFormatFlags.NoWrap);
            StringFormat oneLine = new StringFormat(StringFormatFlags.LineLimit);
            string text = "alpha beta gamma delta";

            // In a 60 px wide box, "alpha beta gamma delta" wraps at the spaces into two lines.
            // NoWrap keeps it on one line.
            Assert.Equal(new[] { "alpha beta", "gamma delta" }, Lines(Draw(g => g.DrawString(text, font, Brushes.Black, narrow, near))));
            Assert.Equal(new[] { text }, Lines(Draw(g => g.DrawString(text, font, Brushes.Black, narrow, noWrap))));
            // With LineLimit, a 20 px high box keeps one line, because a second 12 px line would
            // not fit.
            Assert.Single(Lines(Draw(g => g.DrawString(text, font, Brushes.Black, new RectangleF(10, 10, 60, 20), oneLine))));
            float left = FirstX(Draw(g => g.DrawString("ab", font, Brushes.Black, narrow, near)));
            float middle = FirstX(Draw(g => g.DrawString("ab", font, Brushes.Black, narrow, center)));
            float right = FirstX(Draw(g => g.DrawString("ab", font, Brushes.Black, narrow, far)));
            // Near alignment starts at the box's left edge, x 10. The centre position must lie
            // halfway between near and far, compared to one decimal place.
            Assert.Equal(10, left);
            Assert.Equal(middle - left, right - middle, 1);
            Assert.True(right > middle);
            // A transparent brush emits no text at all.
            Assert.Empty(Lines(Draw(g => g.DrawString(text, font, Brushes.Transparent, narrow, near))));
        }

        [Fact]
        public void CoordinatesFromTheTopLeftAreFlippedToThePageBottom()
        {
            // y is flipped against the 100-high page. A top of 20 plus a height of 40 gives a
            // bottom-left y of 100 - 60 = 40, and the line from (0,0) to (5,10) becomes 0 100 to 5
            // 90.
            Assert.Contains("10 40 30 40 re f", Draw(g => g.FillRectangle(Brushes.Red, new RectangleF(10, 20, 30, 40))));
            Assert.Contains("0 100 m 5 90 l S", Draw(g => g.DrawLine(Pens.Red, new PointF(0, 0), new PointF(5, 10))));
            // A transparent pen draws nothing, leaving only the graphics-state save "q".
            Assert.Equal("q\n", Draw(g => g.DrawLine(new Pen(Color.Transparent), new PointF(0, 0), new PointF(5, 10))));
        }

        [Fact]
        public void StandardFontsAreChosenByFamilyAndStyle()
        {
            // Arial maps to Helvetica, the generic serif family to Times and the generic monospace
            // family to Courier, and the style picks the Bold, Italic or Oblique variant.
            Assert.Equal("Helvetica", new PdfFont(new Font("Arial", 10)).BaseFont);
            Assert.Equal("Helvetica-BoldOblique", new PdfFont(new Font("Arial", 10, FontStyle.Bold | FontStyle.Italic)).BaseFont);
            Assert.Equal("Times-Roman", new PdfFont(new Font(FontFamily.GenericSerif, 10)).BaseFont);
            Assert.Equal("Times-Italic", new PdfFont(new Font(FontFamily.GenericSerif, 10, FontStyle.Italic)).BaseFont);
            Assert.Equal("Courier-Bold", new PdfFont(new Font(FontFamily.GenericMonospace, 10, FontStyle.Bold)).BaseFont);
        }
    }
}

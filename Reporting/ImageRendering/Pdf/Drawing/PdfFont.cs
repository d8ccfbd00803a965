using System.Drawing;

namespace Telerik.Reporting.ImageRendering.Pdf.Drawing
{
    /// <summary>
    /// The standard Type 1 font that stands for a GDI font: Courier for fixed-pitch families,
    /// Times for serif families and Helvetica for the rest, in the font's weight and slant.
    /// </summary>
    internal class PdfFont
    {
        private System.Drawing.Font gdiFont;
        private string baseFont;

        public PdfFont(System.Drawing.Font gdiFont)
        {
            this.gdiFont = gdiFont;
            string family = gdiFont.FontFamily.Name.ToLowerInvariant();
            bool bold = gdiFont.Bold;
            bool italic = gdiFont.Italic;
            if (family.Contains("courier") || family.Contains("mono") || family.Contains("consolas") || family.Contains("console"))
            {
                this.baseFont = "Courier" + Suffix(bold, italic, "Oblique", string.Empty);
            }
            else if (family.Contains("times") || family.Contains("georgia") || family.Contains("garamond")
                || (family.Contains("serif") && !family.Contains("sans")))
            {
                this.baseFont = "Times" + Suffix(bold, italic, "Italic", "-Roman");
            }
            else
            {
                this.baseFont = "Helvetica" + Suffix(bold, italic, "Oblique", string.Empty);
            }
        }

        private static string Suffix(bool bold, bool italic, string slant, string regular)
        {
            if (bold || italic)
            {
                return "-" + (bold ? "Bold" : string.Empty) + (italic ? slant : string.Empty);
            }
            return regular;
        }

        public string BaseFont
        {
            get { return this.baseFont; }
        }

        public System.Drawing.Font GdiFont
        {
            get { return this.gdiFont; }
        }

        /// <summary>
        /// The em size in points; a font sized in pixels is taken at 96 pixels per inch.
        /// </summary>
        public float Size
        {
            get { return GraphicsUnit.Pixel == this.gdiFont.Unit ? this.gdiFont.Size * 72f / 96f : this.gdiFont.SizeInPoints; }
        }
    }
}

/*
 * Collects pages, standard font names and finished image objects, then writes them out as one PDF
 * file. PdfGraphics registers fonts with GetFontName and images with AddImage, and both return
 * resource names whose numbers follow list order. Save relies on that order to put each font and
 * image at the object number the shared resource dictionary points to. All text is kept as strings
 * whose chars are Latin-1 bytes, so binary image data and byte offsets survive Write unchanged.
 */
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using Telerik.Reporting.ImageRendering.Pdf.Filters;

namespace Telerik.Reporting.ImageRendering.Pdf
{
    /// <summary>
    /// A PDF 1.4 document: pages, the standard fonts their text uses and their images. All pages
    /// share one resource dictionary.
    /// </summary>
    internal class PdfDocument
    {
        private List<PdfPageDictionary> pages = new List<PdfPageDictionary>();
        /// <summary>
        /// Base font names in first-use order; index i is named F(i+1) and is written as object
        /// firstFont + i.
        /// </summary>
        private List<string> fonts = new List<string>();
        /// <summary>
        /// Complete image object bodies rather than names; index i is named Im(i+1).
        /// </summary>
        private List<string> images = new List<string>();

        public PdfPageDictionary AddPage()
        {
            PdfPageDictionary page = new PdfPageDictionary(this);
            this.pages.Add(page);
            return page;
        }

        /// <summary>
        /// The resource name of a standard font, such as F1.
        /// </summary>
        internal string GetFontName(string baseFont)
        {
            // A linear search means a font asked for again keeps its first name, so it is never
            // added twice.
            if (!this.fonts.Contains(baseFont))
            {
                this.fonts.Add(baseFont);
            }
            return "F" + (this.fonts.IndexOf(baseFont) + 1);
        }

        /// <summary>
        /// Adds an image of width x height RGB bytes and returns its resource name, such as Im1.
        /// </summary>
        internal string AddImage(int width, int height, byte[] rgb)
        {
            // The RGB bytes are Flate-compressed and held as a Latin-1 string, one char per byte,
            // so Save writes the same bytes back. /Length counts those compressed bytes.
            byte[] data = new FlateDecode().Encode(rgb);
            this.images.Add(string.Format("<< /Type /XObject /Subtype /Image /Width {0} /Height {1} /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /FlateDecode /Length {2} >>\nstream\n{3}\nendstream",
                width, height, data.Length, Latin1.GetString(data)));
            // The name follows the list count, matching the /Im entries Save numbers from 1.
            return "Im" + this.images.Count;
        }

        /// <summary>
        /// ISO-8859-1 maps each byte 0 to 255 to the char with the same code and back again.
        /// </summary>
        internal static readonly Encoding Latin1 = Encoding.GetEncoding(28591);

        /// <summary>
        /// Writes the document with its cross-reference table. Objects: 1 catalog, 2 page tree,
        /// 3 resources, then a page and its content for each page, then fonts and images.
        /// </summary>
        public void Save(Stream stream)
        {
            List<string> objects = new List<string>();
            int firstPage = 4;
            // For example, with 2 pages, 1 font and 1 image, the pages are objects 4 and 6, their
            // contents 5 and 7, the font 8 and the image 9.
            int firstFont = firstPage + 2 * this.pages.Count;
            int firstImage = firstFont + this.fonts.Count;

            StringBuilder kids = new StringBuilder();
            for (int i = 0; i < this.pages.Count; i++)
            {
                kids.AppendFormat("{0} 0 R ", firstPage + 2 * i);
            }
            StringBuilder resources = new StringBuilder("<< /ProcSet [/PDF /Text /ImageC] /Font <<");
            for (int i = 0; i < this.fonts.Count; i++)
            {
                resources.AppendFormat(" /F{0} {1} 0 R", i + 1, firstFont + i);
            }
            resources.Append(" >> /XObject <<");
            for (int i = 0; i < this.images.Count; i++)
            {
                resources.AppendFormat(" /Im{0} {1} 0 R", i + 1, firstImage + i);
            }
            resources.Append(" >> >>");

            objects.Add("<< /Type /Catalog /Pages 2 0 R >>");
            objects.Add(string.Format("<< /Type /Pages /Kids [{0}] /Count {1} >>", kids.ToString().Trim(), this.pages.Count));
            objects.Add(resources.ToString());
            for (int i = 0; i < this.pages.Count; i++)
            {
                PdfPageDictionary page = this.pages[i];
                // The appended Q closes the q the content opens with, which SetClip keeps
                // balanced.
                string content = page.Content.ToString() + "Q\n";
                objects.Add(string.Format(CultureInfo.InvariantCulture, "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {0} {1}] /Resources 3 0 R /Contents {2} 0 R >>",
                    PdfPageDictionary.Format(page.Width), PdfPageDictionary.Format(page.Height), firstPage + 2 * i + 1));
                // /Length counts bytes. With Latin-1 this equals the number of chars.
                objects.Add(string.Format("<< /Length {0} >>\nstream\n{1}endstream", Latin1.GetByteCount(content), content));
            }
            foreach (string baseFont in this.fonts)
            {
                objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /" + baseFont + " /Encoding /WinAnsiEncoding >>");
            }
            objects.AddRange(this.images);

            // Objects are written to a memory stream first, so Position gives each object's byte
            // offset from the start of the file whatever the target stream is.
            MemoryStream output = new MemoryStream();
            // After the header comes a comment line of bytes above 127, the customary sign that
            // the file holds binary data.
            Write(output, "%PDF-1.4\n%\u00e2\u00e3\u00cf\u00d3\n");
            long[] offsets = new long[objects.Count];
            for (int i = 0; i < objects.Count; i++)
            {
                offsets[i] = output.Position;
                Write(output, string.Format("{0} 0 obj\n{1}\nendobj\n", i + 1, objects[i]));
            }
            long xref = output.Position;
            StringBuilder trailer = new StringBuilder();
            // Entry 0 heads the free list. Each entry is exactly 20 bytes (a ten-digit offset, the
            // generation and n), as the cross-reference format needs.
            trailer.AppendFormat("xref\n0 {0}\n0000000000 65535 f \n", objects.Count + 1);
            foreach (long offset in offsets)
            {
                trailer.AppendFormat("{0:D10} 00000 n \n", offset);
            }
            // startxref gives the byte where the xref keyword starts, and /Size counts entry 0 as
            // well.
            trailer.AppendFormat("trailer\n<< /Size {0} /Root 1 0 R >>\nstartxref\n{1}\n%%EOF\n", objects.Count + 1, xref);
            Write(output, trailer.ToString());
            output.WriteTo(stream);
        }

        private static void Write(Stream stream, string text)
        {
            byte[] bytes = Latin1.GetBytes(text);
            stream.Write(bytes, 0, bytes.Length);
        }
    }

    /// <summary>
    /// A page of the given size in points and its content stream.
    /// </summary>
    internal class PdfPageDictionary
    {
        private PdfDocument document;
        /// <summary>
        /// Content opens with q so that SetClip's leading Q always has a saved state to restore.
        /// </summary>
        private StringBuilder content = new StringBuilder("q\n");
        /// <summary>
        /// The default size of 612 by 792 points is US Letter, 8.5 by 11 inches at 72 points per
        /// inch.
        /// </summary>
        private float width = 612;
        private float height = 792;

        internal PdfPageDictionary(PdfDocument document)
        {
            this.document = document;
        }

        public float Width
        {
            get { return this.width; }
            set { this.width = value; }
        }

        public float Height
        {
            get { return this.height; }
            set { this.height = value; }
        }

        internal PdfDocument Document
        {
            get { return this.document; }
        }

        /// <summary>
        /// The page's operators; it opens with a saved graphics state that Save closes.
        /// </summary>
        internal StringBuilder Content
        {
            get { return this.content; }
        }

        internal static string Format(float value)
        {
            // Writes up to three decimals with a dot in every culture and drops trailing zeros:
            // 12.34567 gives 12.346 and 612 gives 612.
            return value.ToString("0.###", CultureInfo.InvariantCulture);
        }
    }
}

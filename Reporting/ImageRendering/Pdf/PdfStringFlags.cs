/*
 * Packs a PdfStringEncoding value into the low four bits and adds extra string flags above them.
 */
using System;

namespace Telerik.Reporting.ImageRendering.Pdf
{
    [Flags]
    internal enum PdfStringFlags
    {
        RawEncoding = (int)PdfStringEncoding.RawEncoding,
        StandardEncoding = (int)PdfStringEncoding.StandardEncoding,
        PDFDocEncoding = (int)PdfStringEncoding.PDFDocEncoding,
        WinAnsiEncoding = (int)PdfStringEncoding.WinAnsiEncoding,
        MacRomanEncoding = (int)PdfStringEncoding.MacRomanEncoding,
        MacExpertEncoding = (int)PdfStringEncoding.MacExpertEncoding,
        Unicode = (int)PdfStringEncoding.Unicode,
        
        /// <summary>
        /// Masking with 0x0F recovers the encoding. All seven encodings, 0 to 6, fit inside.
        /// </summary>
        EncodingMask = 0x0F,

        /// <summary>
        /// This bit lies outside the mask, so it can be ORed with any encoding.
        /// </summary>
        HexLiteral = 0x80,
    }
}

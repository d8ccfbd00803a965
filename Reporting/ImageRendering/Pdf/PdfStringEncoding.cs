using System;

namespace Telerik.Reporting.ImageRendering.Pdf
{
    /// <summary>
    /// Specifies how a string is converted into an array of bytes or vice versa. It also influences the string literal or 
    /// hex string representation when serialized into a PDF file.
    /// </summary>
    [Flags]
    public enum PdfStringEncoding
    {
        /// <summary>
        /// The constructor did not specify a special encoding. RAW means that the lower bytes of the characters are treated as byte array.
        /// So the PDF encoding for an UTF-8 string will fail in most cases. 
        /// </summary>
        RawEncoding = 0x00,

        /// <summary>
        /// Use ISO-8859-1 (same as ANSI/Windows-1252 except for code page 0x80A0).
        /// </summary>
        StandardEncoding = 0x01,

        /// <summary>
        /// Use PDF document encoding (same as ANSI/Windows-1252 except for code pages 0x9xhh).
        /// </summary>
        PDFDocEncoding = 0x02,

        /// <summary>
        /// Use ANSI/Windows-1252 character set.
        /// </summary>
        WinAnsiEncoding = 0x03,

        /// <summary>
        /// Use MacRoman character set.
        /// </summary>
        MacRomanEncoding = 0x04,

        /// <summary>
        /// Use MacExpert character set.
        /// </summary>
        MacExpertEncoding = 0x05,

        /// <summary>
        /// Use UTF-16 Unicode character set, byte order to be determined by BOM.
        /// </summary>
        Unicode = 0x06,
    }
}

namespace Telerik.Reporting.ImageRendering.Pdf.IO
{
    /// <summary>
    /// Mode of the PDF writer.
    /// </summary>
    public enum PdfWriterMode
    {
        /// <summary>
        /// Compact mode.
        /// </summary>
        Compact,
        /// <summary>
        /// Standard format.
        /// </summary>
        Standard,
        /// <summary>
        /// Indented mode.
        /// </summary>
        Indented,
        /// <summary>
        /// Verbose indentation mode.
        /// </summary>
        Verbose
    }
}

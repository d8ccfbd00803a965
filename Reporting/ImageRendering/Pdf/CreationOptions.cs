namespace Telerik.Reporting.ImageRendering.Pdf
{
    /// <summary>
    /// Specifies options when new PDF object is created.
    /// </summary>
    internal enum CreationOptions
    {
        /// <summary>
        /// The object is created as part of the document, that means it is added to the PDF document's
        /// internal object table. PDF objects must not use some feature twice, e.g. two different pages
        /// cannot use the same PdfPage object.
        /// </summary>
        Create,

        /// <summary>
        /// The object is created as an indirect object. Use this option if you want to create indirect references to a standard
        /// PDF objects without adding the object itself to the PDF document.
        /// </summary>
        CreateIndirect,
    }
}

namespace Telerik.Reporting.ImageRendering.Pdf.Fonts.TrueType
{
    /// <summary>
    /// Apple is declared last but has the value 0. Position in the enum does not change the values.
    /// </summary>
    internal enum PlatformId
    {
        Mac = 1,
        Iso = 2,
        Win = 3,

        Apple = 0x00,
    }

    /// <summary>
    /// Encoding IDs read together with PlatformId.Win.
    /// </summary>
    internal enum WinEncodingId
    {
        /// <summary>
        /// Maps the character to a glyph index value using the encoding for Windows Symbol.
        /// </summary>
        Symbol = 0x00,

        /// <summary>
        /// Maps the character to a glyph index value using the encoding for Unicode.
        /// </summary>
        Unicode = 0x01

    }
}

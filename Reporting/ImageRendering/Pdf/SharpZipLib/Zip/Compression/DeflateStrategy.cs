namespace Telerik.Reporting.ImageRendering.Pdf.SharpZipLib.Zip.Compression
{
	/// <summary>
	/// This enum contains the compression strategies available when deflating
	/// the data.
	/// </summary>
    internal enum DeflateStrategy
    {
        // <summary>
        // The default strategy
        // </summary>
        Default = 0,
        // <summary>
        // The cpmpression strategy for filtered data
        // </summary>
        Filtered = 1,
        // <summary>
        // The compression strategy for Huffman coding only
        // </summary>
        HuffmanOnly = 2
    }
}

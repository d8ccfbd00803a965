/*
 * Names the renderer's output target and the encodings it can produce.
 */
namespace Telerik.Reporting.ImageRendering
{
    internal enum RendererFormat
    {
        IMAGE,
        PDF
    }
    internal enum FormatEncoding
    {
        BMP,
        EMF,
        EMFPLUS,
        GIF,
        JPEG,
        PNG,
        TIFF,
        PDF,
    }
}

/*
 * Choices for text alignment, border lines and image sizing; a border side with LineType.None is
 * not drawn by the image renderer.
 */
namespace Telerik.Reporting.Drawing
{
    public enum HorizontalAlign
    {
        Left,
        Center,
        Right
    }

    public enum VerticalAlign
    {
        Top,
        Middle,
        Bottom
    }

    public enum LineType
    {
        None,
        Solid
    }

    public enum ImageSizeMode
    {
        AutoSize,
        ActualSize,
        CenterImage,
        StretchImage,
        ZoomImage
    }
}

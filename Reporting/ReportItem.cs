/*
 * Defines positioned report items. ReportItem holds a location and a size in Unit values and
 * exposes their parts and a rectangle in pixels. TextBox adds text, data binding and growth
 * options, and PictureBox holds an image and how it is sized. When a report is bound to data, the
 * processor replaces Text with the formatted DataField value. GetMimeType looks up the image's own
 * format among the GDI+ encoders.
 */
using System.Drawing;
using System.Drawing.Imaging;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting
{
    /// <summary>
    /// An item placed in a section by its location and size.
    /// </summary>
    public class ReportItem : ReportItemBase
    {
        /// <summary>
        /// Both start at zero, so a new item is an empty rectangle at the section's origin.
        /// </summary>
        private PointU location = new PointU(Unit.Zero, Unit.Zero);
        private SizeU size = new SizeU(Unit.Zero, Unit.Zero);

        public PointU Location
        {
            get { return this.location; }
            set { this.location = value; }
        }

        public SizeU Size
        {
            get { return this.size; }
            set { this.size = value; }
        }

        public Unit Left
        {
            get { return this.location.X; }
        }

        public Unit Top
        {
            get { return this.location.Y; }
        }

        public Unit Width
        {
            get { return this.size.Width; }
        }

        public Unit Height
        {
            get { return this.size.Height; }
        }

        /// <summary>
        /// The item's rectangle in pixels.
        /// </summary>
        public RectangleF Bounds
        {
            // Left and Top come from Location and Width and Height from Size, each taken through
            // FPixels.
            get { return new RectangleF(this.Left.FPixels, this.Top.FPixels, this.Width.FPixels, this.Height.FPixels); }
        }
    }

    public class TextBox : ReportItem
    {
        /// <summary>
        /// Text, DataField and Format start empty rather than null. A new box grows and wraps by
        /// default and does not shrink.
        /// </summary>
        private string text = string.Empty;
        private string dataField = string.Empty;
        private string format = string.Empty;
        private bool canGrow = true;
        private bool canShrink;
        private bool wordWrap = true;

        public string Text
        {
            get { return this.text; }
            set { this.text = value; }
        }

        /// <summary>
        /// The field whose value replaces Text when the report is bound to data.
        /// </summary>
        public string DataField
        {
            get { return this.dataField; }
            set { this.dataField = value; }
        }

        /// <summary>
        /// A composite format such as "{0:C2}" for the bound value.
        /// </summary>
        public string Format
        {
            // The processor passes the bound value as argument 0 of string.Format and uses "{0}"
            // when this is empty, so a pattern without {0} prints as it is.
            get { return this.format; }
            set { this.format = value; }
        }

        public bool CanGrow
        {
            get { return this.canGrow; }
            set { this.canGrow = value; }
        }

        public bool CanShrink
        {
            get { return this.canShrink; }
            set { this.canShrink = value; }
        }

        public bool WordWrap
        {
            get { return this.wordWrap; }
            set { this.wordWrap = value; }
        }
    }

    public class PictureBox : ReportItem
    {
        private Image imageData;
        /// <summary>
        /// A new picture box uses AutoSize until Sizing is set.
        /// </summary>
        private ImageSizeMode sizing = ImageSizeMode.AutoSize;

        public Image ImageData
        {
            get { return this.imageData; }
            set { this.imageData = value; }
        }

        public ImageSizeMode Sizing
        {
            get { return this.sizing; }
            set { this.sizing = value; }
        }

        /// <summary>
        /// The MIME type of the encoder for the image's own format.
        /// </summary>
        public string GetMimeType()
        {
            // Compares the image's RawFormat GUID with each encoder's format ID, so ImageData must
            // be set before this is called.
            foreach (ImageCodecInfo codec in ImageCodecInfo.GetImageEncoders())
            {
                if (codec.FormatID == this.imageData.RawFormat.Guid)
                {
                    return codec.MimeType;
                }
            }
            // When no encoder matches the image's format, the generic binary MIME type is
            // returned.
            return "application/octet-stream";
        }
    }
}

/*
 * Writes a picture box's image as a separate stream and emits a div containing an img that points
 * at that stream. Render skips items without image data, saves the image under a new GUID-based
 * stream id, then builds the markup. The div gets a class for the box's style with hidden overflow
 * and, unless the mode is AutoSize, the box's pixel size. The img gets its placement from the
 * sizing mode, and its src is either the report URL with a StreamID parameter or a cid: reference
 * to the same id.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using Telerik.Reporting.Drawing;
using Telerik.Reporting.Processing;
using Telerik.Reporting.Interfaces.Rendering;
using Telerik.Reporting.Utilities;
using Drawing2D = System.Drawing.Drawing2D;
using System.Web.UI;

namespace Telerik.Reporting.HtmlRendering
{
    internal class ImageRenderer : HtmlItemRender
    {
        void InternalImageRender( HtmlRenderingContext context, PictureBox pictureBoxItem, string baseReportUrl, string uniqueImageID )
        {
            HtmlTextWriter writer = context.HtmlWriter;
            // Markup is built in a separate writer with an empty NewLine and zero indent, so the
            // div and img come out as one unbroken string that is then written into the context
            // writer at its current position.
            HtmlTextWriter tempWriter = new HtmlTextWriter( new StringWriter() );
            tempWriter.NewLine = string.Empty;
            tempWriter.Indent = 0;

            Image image = pictureBoxItem.ImageData;
            StyleBuilder style = StyleBuilder.FromStyle( pictureBoxItem.Style );
            int width = pictureBoxItem.Width.Pixels;
            int height = pictureBoxItem.Height.Pixels;
            int imageWidth = image.Width;
            int imageHeight = image.Height;

            //sets overflow to hidden preserving the picturebox size if the image is larger than the available size.
            style["overflow"] = "hidden";
            switch( pictureBoxItem.Sizing )
            {
                // AutoSize mode leaves the box to the picture's own size; every other mode fixes the
                // box to the item size.
                case ImageSizeMode.AutoSize:
                    style["float"] = "left";
                    style["height"] = "auto";
                    break;
                default:
                    style["width"] = width.ToString() + "px";
                    style["height"] = height.ToString() + "px";
                    break;
            }

            // The container's style goes through the style manager as a class name rather than as
            // an inline style attribute.
            string containerClass = context.StyleManager.GetClassName( style.ToString() );
            tempWriter.AddAttribute( HtmlTextWriterAttribute.Class, containerClass );
            tempWriter.RenderBeginTag( HtmlTextWriterTag.Div );

            // sets the image's size.
            switch( pictureBoxItem.Sizing )
            {
                case ImageSizeMode.CenterImage:
                    // The cast applies before the division, so halves survive: a 200x100 box with
                    // a 300x50 image gives left -50px and top 25px, and the hidden overflow crops
                    // the part shifted outside.
                    double x = (float)( width - imageWidth ) / 2;
                    double y = (float)( height - imageHeight ) / 2;
                    string positionStyle = string.Format( CultureInfo.InvariantCulture, "position:relative;left:{0}px;top:{1}px", x, y );
                    tempWriter.AddAttribute( HtmlTextWriterAttribute.Style, positionStyle );
                    break;
                case ImageSizeMode.StretchImage:
                    tempWriter.AddAttribute( HtmlTextWriterAttribute.Style, "width:100%; height:100%" );
                    break;
                case ImageSizeMode.ZoomImage:
                    // Scales by the smaller ratio and centres along the other axis: a 200x100 box
                    // with a 400x100 image gives heightRatio 1 and widthRatio 0.5, so width:100%
                    // and top (100 - 100*0.5)/2 = 25px.
                    double heightRatio = (double)height / imageHeight;
                    double widthRatio = (double)width / imageWidth;
                    string currentStyle = "position:relative;";
                    if( heightRatio > widthRatio )
                    {
                        currentStyle += string.Format( CultureInfo.InvariantCulture, "width:100%; top:{0}px", ( height - imageHeight * widthRatio ) / 2 );
                    }
                    else
                    {
                        currentStyle += string.Format( CultureInfo.InvariantCulture, "height:100%; left:{0}px", ( width - imageWidth * heightRatio ) / 2 );
                    }
                    tempWriter.AddAttribute( HtmlTextWriterAttribute.Style, currentStyle );
                    break;
                case ImageSizeMode.AutoSize:
                    // Writes the image's own pixel size as width and height attributes, e.g. 120px
                    // and 80px.
                    tempWriter.AddAttribute( HtmlTextWriterAttribute.Width, String.Format( "{0:d}px", imageWidth ) );
                    tempWriter.AddAttribute( HtmlTextWriterAttribute.Height, String.Format( "{0:d}px", imageHeight ) );
                    break;
            }

            // Without a BaseReportUrl in the device info, the src is cid: plus the id, the URL
            // scheme for referring to a MIME part by its Content-ID.
            string imgTagSrc = ( baseReportUrl != null ) ? baseReportUrl + "&StreamID=" + uniqueImageID : "cid:" + uniqueImageID;
            tempWriter.AddAttribute( HtmlTextWriterAttribute.Alt, "Image" );
            tempWriter.AddAttribute( HtmlTextWriterAttribute.Src, imgTagSrc );
            tempWriter.Indent = 0;
            tempWriter.RenderBeginTag( HtmlTextWriterTag.Img );
            // This end tag closes the img and the next one closes the container div.
            tempWriter.RenderEndTag();
            tempWriter.RenderEndTag();

            writer.Write( tempWriter.InnerWriter.ToString() );
        }

        /// <summary>
        /// Saves the image specified by PictureBox in stream opened by invoking a HtmlRenderingContext.
        /// </summary>
        /// <param name="pictureBoxItem">The picture box item.</param>
        /// <param name="renderingContext">The rendering context.</param>
        /// <param name="uniqueImageID">The unique image ID.</param>
        static void SaveImageInStream( PictureBox pictureBoxItem, HtmlRenderingContext renderingContext, string uniqueImageID )
        {
            Image image = pictureBoxItem.ImageData;
            // The stream is named by the image id, with no text encoding and the picture box's
            // MIME type.
            Stream imageStream = renderingContext.CreateAndRegisterStreamCallback( uniqueImageID, string.Empty, null, pictureBoxItem.GetMimeType() );
            // RawFormat saves the image in its own format rather than converting it.
            image.Save( imageStream, image.RawFormat );
            byte[] memoryStreamBytes = new byte[imageStream.Length];
            imageStream.Read( memoryStreamBytes, 0, memoryStreamBytes.Length );
        }

        /// <summary>
        /// Returns ID to be used as image stream id, little bit optimized against being too long
        /// </summary>
        static string GenUniqueImageID()
        {
            // The N format gives 32 hex digits with no hyphens; the value serves both as the
            // stream name and in the src.
            return Guid.NewGuid().ToString( "N" );
        }

        /// <summary>
        /// Draws an image.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <param name="context">The rendering context.</param>
        protected override void Render( ReportItemBase item, HtmlRenderingContext context )
        {
            string uniqueImageId = GenUniqueImageID();
            PictureBox pictureBoxItem = item as PictureBox;
            // A picture box without an image writes nothing.
            if( null == pictureBoxItem.ImageData )
            {
                return;
            }
            // The stream is saved before the markup is written, and both use the same id.
            SaveImageInStream( pictureBoxItem, context, uniqueImageId );
            InternalImageRender( context, pictureBoxItem, (string)context.DeviceInfo["BaseReportUrl"], uniqueImageId );
        }
    }
}

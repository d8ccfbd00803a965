/*
 * Renders report pages through GDI+ to raster images, a multi-page TIFF or metafiles, choosing the
 * target from the context's OutputFormat. NewPhysicalPage builds a fresh drawing surface for each
 * page, gives its Graphics to the canvas and clears it to white. SendPhysicalPages runs once the
 * last column of a page is filled, or when forced. It releases that Graphics and writes the page
 * to a stream from createStreamCallback. For TIFF the first page's bitmap holds the open
 * multi-frame file, later pages are appended to it, and End closes the file, so the call order is
 * NewPhysicalPage, drawing, SendPhysicalPages for each page, then End.
 */
using System;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Diagnostics;
using System.Text;
using Telerik.Reporting.Interfaces.Rendering;

namespace Telerik.Reporting.ImageRendering
{
	internal class CompositionGdi : CompositionBase
	{
        #region Fields
        
        /// <summary>
        /// For BMP, GIF, JPEG and PNG this is the current page; for TIFF it is the first frame,
        /// kept alive until End because later frames are appended through it.
        /// </summary>
        private Bitmap          bitmapFirstPage;
        /// <summary>
        /// TIFF pages after the first; null while the first TIFF page is being drawn, which
        /// SaveTiffPage uses to tell the first page from the rest.
        /// </summary>
        private Bitmap          bitmapCurrentPage;
        /// <summary>
        /// Replaced on every metafile page; CreateMetafile disposes the previous one first.
        /// </summary>
        private Metafile        metafile;

        /// <summary>
        /// Created when the first TIFF frame is saved and reused afterwards: Param[0] is switched
        /// from MultiFrame to FrameDimensionPage for appended pages and to Flush in End.
        /// </summary>
        private EncoderParameters           encoderParameters;
        private ImageCodecInfo              imageCodecInfo;

        #endregion

        #region Constructors and Destructor

        internal CompositionGdi(Telerik.Reporting.Report report, System.Collections.Hashtable deviceInfo, CreateStream createStreamCallback)
		   : base(RendererFormat.IMAGE, report, deviceInfo, createStreamCallback)
		{
			this.canvas = new CanvasGdi(this);
		}

        protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

        #endregion
        
        #region Internal Methods

        internal override void Reset()
		{
			base.Reset();

            // Because CreateTiffPage treats a null bitmapFirstPage as the first page, clearing
            // these makes the next page start a new TIFF file.
            this.bitmapFirstPage = null;
            this.bitmapCurrentPage = null;
            this.metafile = null;
		}

		#endregion
        
        #region Protected Methods

        protected override void NewPhysicalPage()
		{
			// bitsGraphics is created once and kept; CreateMetafile takes its device context as
			// the reference device.
			if ( null == this.bitsGraphics )
			{
				this.CreateBitsGraphics();
			}

			// All raster formats share one bitmap path. EMF records both EMF+ and GDI records
			// (EmfPlusDual); any other format not listed records EMF+ only.
			switch ( this.context.OutputFormat )
			{
			case FormatEncoding.BMP:
			case FormatEncoding.GIF:
			case FormatEncoding.JPEG:
			case FormatEncoding.PNG:
				this.CreateBitmapPage();
				break;
			case FormatEncoding.TIFF:
				this.CreateTiffPage();
				break;
			case FormatEncoding.EMF:
				this.CreateMetafile(System.Drawing.Imaging.EmfType.EmfPlusDual);
                break;
            default:
                this.CreateMetafile(System.Drawing.Imaging.EmfType.EmfPlusOnly);
                break;
			}

			// Runs after the switch because each page gets a brand-new Graphics, which does not
			// inherit the previous page's settings.
			this.SetGraphicsProperties();

            // A new Bitmap starts fully transparent, so the white fill gives raster and TIFF pages
            // an opaque background.
            this.canvas.Graphics.Clear(Color.White);

			base.NewPhysicalPage();
		}

		protected override void SendPhysicalPages( bool force )
		{
			// currentColumnIndex is zero-based: with ColumnCount 3 the call returns at indexes 0
			// and 1 and sends the page at index 2, unless force is set.
			if ( !force && this.currentColumnIndex < this.context.ColumnCount-1 )
			{
				return;
			}
			else
			{
			    // Disposing the page Graphics flushes pending drawing, which matters for
			    // metafiles before the stream is finished; a blank page's Graphics is released too.
			    if ( null != this.canvas.Graphics )
			    {
			        this.canvas.Graphics.Dispose();
			    }
			    // Only an empty page that is a raster page or the first TIFF page loses its
			    // bitmap. SavePageToStream then writes no image, and for TIFF the next page
			    // becomes the first frame.
			    if ( this.pageEmpty )
			    {
			        if (this.bitmapCurrentPage == null && null != this.bitmapFirstPage)
			        {
			            this.bitmapFirstPage.Dispose();
			            this.bitmapFirstPage = null;
			        }
			    }
			    this.canvas.Graphics = null;
			    this.pageSaved	= true;


				switch ( this.context.OutputFormat )
				{ 
				    case FormatEncoding.BMP:
				        this.SavePageToStream(ImageFormat.Bmp, "bmp", "image/bmp");
                        break;
					    
				    case FormatEncoding.GIF:
				        this.SavePageToStream(ImageFormat.Gif, "gif", "image/gif");
				        break;
				    case FormatEncoding.JPEG:
				        this.SavePageToStream(ImageFormat.Jpeg, "jpeg", "image/jpeg");
                        break;
                    case FormatEncoding.PNG:
				        this.SavePageToStream(ImageFormat.Png, "png", "image/png");
                        break;
                    case FormatEncoding.TIFF:
				        this.SaveTiffPage();
                        break;
				    default:
			            // Metafile formats land here. When graphicsStreamed is set, the metafile
			            // was recorded straight into outputStream, so only Finish remains, and
			            // only if the stream implements IRenderStream.
			            IRenderStream renderStream = this.outputStream as IRenderStream;
			            if(renderStream != null)
				            renderStream.Finish();
                        break;
				}

			}
		}

		internal override void End()
		{
			base.End ();
			
			// A Flush save flag on the first frame closes the multi-frame TIFF. With no first
			// frame, for example when every page was empty, nothing is written.
			if ( this.context.OutputFormat == FormatEncoding.TIFF && this.bitmapFirstPage != null )
			{
				encoderParameters.Param[0] = 
                            new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.Flush);
            
				this.bitmapFirstPage.SaveAdd(encoderParameters);
			}
		}

		#endregion

        #region Private Methods

        private void CreateBitmapPage()
		{
			// Only one raster bitmap is alive at a time; the previous page's bitmap is disposed
			// before it is replaced.
			if ( null != this.bitmapFirstPage )
			{
				this.bitmapFirstPage.Dispose();
			}

			this.bitmapFirstPage = this.CreatePageBitmap();
			this.canvas.Graphics = Graphics.FromImage( this.bitmapFirstPage );
		}

		private void CreateTiffPage()
		{
            // The first page becomes the anchor frame. Each later page replaces bitmapCurrentPage,
            // disposing the one already appended by SaveTiffPage.
            Bitmap newPageBitmap = this.CreatePageBitmap();

			if ( null == this.bitmapFirstPage )
			{
                this.bitmapFirstPage = newPageBitmap;
			}
			else
			{
				if ( null != this.bitmapCurrentPage )
				{
					this.bitmapCurrentPage.Dispose();
				}
                this.bitmapCurrentPage = newPageBitmap;
			}

            this.canvas.Graphics = Graphics.FromImage(newPageBitmap);
		}

		private string GetStreamName()
		{
			// Page 3 gives the stream name "str#3".
			return "str#" + this.PageNumber;
		}

		private void CreateMetafile(System.Drawing.Imaging.EmfType emfType)
		{
			// GDI+ cannot use a Graphics while its HDC is held, so the HDC is released in finally
			// even when creation throws, before bitsGraphics is used again.
			IntPtr hdc = IntPtr.Zero;
			if ( null != this.metafile )
			{
				this.metafile.Dispose();
			}
			try
			{
				hdc = this.bitsGraphics.GetHdc();

				// When streamed, each metafile page records directly into its own "emf" stream;
				// otherwise the metafile is recorded without being bound to any output stream
				// here.
				if ( this.graphicsStreamed )
				{
					this.outputStream = this.createStreamCallback(this.GetStreamName(), "emf", null, "image/emf");
					this.metafile = new Metafile(this.outputStream, hdc, this.context.MetafileBounds, 
                                  System.Drawing.Imaging.MetafileFrameUnit.Pixel, emfType);
				}
				else
				{
					this.metafile = new Metafile(hdc, this.context.MetafileBounds, System.Drawing.Imaging.MetafileFrameUnit.Pixel, emfType);
				}
			}
			catch ( System.Exception ex )
			{
				// Logged and rethrown unchanged; the finally block still releases the HDC.
				Debug.WriteLine(ex);
				throw;
			}
			finally
			{
				if ( IntPtr.Zero != hdc )
				{
					this.bitsGraphics.ReleaseHdc(hdc);
					hdc = IntPtr.Zero;
				}
			}

			// Created only after the HDC is released.
			this.canvas.Graphics = Graphics.FromImage(this.metafile);
		}

		private Bitmap CreatePageBitmap()
		{
			// The (int) cast truncates fractional pixel sizes, so 816.7 becomes 816; SetResolution
			// records DpiX and DpiY in the saved image.
			Bitmap bmp = new Bitmap((int)this.context.PageWidth, (int)this.context.PageHeight);
			bmp.SetResolution(this.context.DpiX, this.context.DpiY);

			return bmp;
		}

		private void SaveTiffPage()
		{
			// A null bitmapCurrentPage means the first TIFF page. It opens the single
			// "REPORT_STREAM" stream and saves the first frame as multi-frame with 24-bit colour
			// depth. Param[0] is then switched to FrameDimensionPage so later SaveAdd calls append
			// pages to that stream.
			if ( null == this.bitmapCurrentPage )
			{
				string streamName = "REPORT_STREAM";

				Stream stream = this.createStreamCallback(streamName, "tif", null, "image/tiff");

				if ( null != this.bitmapFirstPage )
				{
					this.encoderParameters = new EncoderParameters(2);
            
					EncoderParameter encoderParam1 = 
                        new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.MultiFrame);
				
					this.encoderParameters.Param[0] = encoderParam1;

                    EncoderParameter colorDepthEncoderParam =
                        new EncoderParameter(System.Drawing.Imaging.Encoder.ColorDepth, 24L);
					
                    this.encoderParameters.Param[1] = colorDepthEncoderParam;
            
					this.imageCodecInfo = GetEncoderInfo("image/tiff");

					this.bitmapFirstPage.Save(stream, imageCodecInfo, encoderParameters);

					encoderParam1 = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.FrameDimensionPage);
				
					encoderParameters.Param[0] = encoderParam1;
				}
			}
			else
			{	
				// Empty later pages are skipped, so no blank frame is added.
				if ( ! this.pageEmpty )
				{
					this.bitmapFirstPage.SaveAdd(this.bitmapCurrentPage, encoderParameters);
				}
			}
		}

		private void SavePageToStream(ImageFormat format, string extension, string mimeType)
		{
			// One stream per page. It is created even when the bitmap of an empty page was
			// disposed, in which case nothing is written to it.
			this.outputStream = this.createStreamCallback(this.GetStreamName(), extension, null, mimeType);
			
			if ( null != this.bitmapFirstPage )
			{
				this.bitmapFirstPage.Save(this.outputStream, format);
			}
		}

		/// <summary>
		/// Conditional("DEBUG") removes every call to this method from non-debug builds; it draws
		/// dashed margin lines and the page number at (10, 10).
		/// </summary>
		[Conditional("DEBUG")]
		private void DrawMargins()
		{
            using (System.Drawing.Pen gray = new System.Drawing.Pen(Color.LightGray))
            {
                gray.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
    			this.canvas.Graphics.DrawLine(gray, 0, context.MarginTop, context.PageWidth, context.MarginTop);
    			this.canvas.Graphics.DrawLine(gray, 0, context.PageHeight-context.MarginBottom, 
    					                            context.PageWidth, context.PageHeight-context.MarginBottom);
    			this.canvas.Graphics.DrawLine(gray, context.MarginLeft, 0, 
    					                            context.MarginLeft, context.PageHeight);
    			this.canvas.Graphics.DrawLine(gray, context.PageWidth-context.MarginRight, 0, 
					                                context.PageWidth-context.MarginRight, context.PageHeight);

    			this.canvas.Graphics.DrawString("" + this.PageNumber, System.Drawing.SystemFonts.MenuFont, 
						                                              System.Drawing.Brushes.DarkGray, 10, 10);
            }
		}

		/// <summary>
		/// Linear search by MIME type; returns null when no installed encoder matches.
		/// </summary>
		private static ImageCodecInfo GetEncoderInfo(string mimeType)
		{
			ImageCodecInfo[] encoders = ImageCodecInfo.GetImageEncoders();
			
			for ( int i = 0; i < encoders.Length; i++)
			{
				if ( encoders[i].MimeType == mimeType)
				{
					return encoders[i];
				}
			}
			
			return null;
		}

        #endregion

	}

}

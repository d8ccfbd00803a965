/*
 * Composes report output as a PDF document. From construction the canvas uses the shared
 * bitsGraphics as a measuring surface. When graphicsStreamed is set, each NewPhysicalPage appends
 * a PDF page sized from the context's pixel size and DPI and opens a PdfGraphics for it. End saves
 * the whole document to a single "pdf" stream.
 */
using System.IO;
using Telerik.Reporting.Interfaces.Rendering;
using Telerik.Reporting.Drawing;
using System.Drawing;

namespace Telerik.Reporting.ImageRendering
{
    using Pdf;
    using Pdf.Drawing;
    
	internal class CompositionPdf : CompositionBase
	{
        
        #region pdf-specific objects

        /// <summary>
        /// Created on the first streamed page and holding every page until End saves it.
        /// </summary>
        PdfDocument pdfDocument;
        PdfGraphics pdfGraphics;
        Pdf.PdfPageDictionary currentPage;

        #endregion

        #region Constructors and Destructor

        internal CompositionPdf( Telerik.Reporting.Report report, System.Collections.Hashtable deviceInfo, CreateStream createStreamCallback)
			: base (RendererFormat.PDF, report, deviceInfo, createStreamCallback)
		{
			this.canvas = new CanvasPdf(this);

			// Gives the canvas a Graphics and its settings right away, before any page exists.
			this.CreateGraphicsForMeasure();
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
			}

			base.Dispose(disposing);
		}

        #endregion

        #region Public properties

        public PdfDocument PdfDocument
        {
            get { return pdfDocument; }
        }

        public PdfGraphics PdfGraphics
        {
            get { return pdfGraphics; }
        }

        #endregion

        #region Private and Internal Methods

        private void CreateGraphicsForMeasure()
        {
            if (null == this.bitsGraphics)
            {
                this.CreateBitsGraphics();
            }

            this.canvas.Graphics = this.bitsGraphics;
            this.SetGraphicsProperties();

            this.canvas.Graphics.Clear(Color.White);
        }
        
        internal override void Reset()
		{
			base.Reset();

            if (null != this.pdfDocument)
            {
            }
		}

        protected override void NewPhysicalPage()
        {
            // Unlike the GDI composition, the base step runs before the page surface is created.
            base.NewPhysicalPage();

            if (this.graphicsStreamed)
            {
                if (null == pdfDocument)
                    pdfDocument = new PdfDocument();

                currentPage = pdfDocument.AddPage();
                // Pixels to points at 72 per inch: 816 px at 96 DPI gives 816 × 72 / 96 = 612 pt.
                currentPage.Width = context.PageWidth * 72f / context.DpiX;
                currentPage.Height = context.PageHeight * 72f / context.DpiY;

                pdfGraphics = PdfGraphics.FromPdfPage(currentPage);
            }
        }

        internal override void End()
        {
            base.End();
            
            // All pages go into this one stream, written once after base.End.
            Stream resultStream = createStreamCallback("imeto na reporta/pdf", "pdf", null, "application/pdf");
            pdfDocument.Save(resultStream);
        }

        #endregion

        #region Overriden Methods

        protected override void SendPhysicalPages(bool force)
        {
            // Same column gate as the GDI composition: with ColumnCount 2, index 0 returns and
            // index 1 is passed on to the base.
            if (!force && this.currentColumnIndex < this.context.ColumnCount - 1)
            {
                return;
            }
            else
            {
                base.SendPhysicalPages(force);
            }
        }
        #endregion
        
    }
}

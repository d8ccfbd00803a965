/*
 * PDF rendering extension. It builds a CompositionPdf and makes a first pass with no limit and no
 * rendering or graphics streaming, which sets the page count. It then resets the composition and
 * renders from a new item tree.
 */
using Telerik.Reporting.Interfaces.Attributes;
using Telerik.Reporting.Interfaces.Rendering;
using System.Collections;

namespace Telerik.Reporting.ImageRendering
{
    [ExtensionNameAttribute("PDF")]
    [ExtensionLocalizedDescriptionAttribute("Description")]
    public class PdfReport : ImageRendererBase
    {
        protected override bool RenderReport(Telerik.Reporting.Report report, Hashtable deviceInfo, CreateStream createStreamCallback)
        {
            CompositionPdf composition = new CompositionPdf(report, deviceInfo, createStreamCallback);

            bool useTwoPasses = true;

            if (useTwoPasses)
            {
                composition.GraphicsStreamed = false;

                // Pass 1
                ProcessPages(composition, RenderingItemFactory.Create(report, null, composition), createStreamCallback, 0, 0, false);

                // Pass 2
                composition.Reset();
                composition.GraphicsStreamed = true;
            }
            // Passing 0 as startPage turns off the page-range check in ProcessPages, so every page
            // of the report is rendered.
            ProcessPages(composition, RenderingItemFactory.Create(report, null, composition), createStreamCallback, 0, 0, true);
            composition.End();

            return true;
        }
    }
}

/*
 * Entry point shared by the image and PDF renderers. Render runs the report through
 * ReportProcessor, passes the processed report to the subclass's RenderReport, and turns any
 * exception into a false result. ProcessPages drives pagination: for each vertical page it
 * calculates the report vertically, then walks the horizontal pages, calculating widths and, when
 * render is set, drawing and sending each physical page, until the report item is Done or the page
 * limit is reached.
 */
using System;
using System.Collections;
using Telerik.Reporting.Interfaces;
using Telerik.Reporting.Interfaces.Rendering;
using Telerik.Reporting.Processing;

namespace Telerik.Reporting.ImageRendering
{
	public abstract class ImageRendererBase : IRenderingExtension, IExtension
	{
		protected ImageRendererBase()
		{
		}

		protected abstract bool RenderReport( Telerik.Reporting.Report report, Hashtable deviceInfo, CreateStream createStreamCallback );

		bool IRenderingExtension.Render( Telerik.Reporting.Report report, Hashtable renderingContext, Hashtable deviceInfo, CreateStream createStreamCallback )
		{
			try
			{
				// The processed report returned here, not the instance passed in, is what
				// RenderReport receives.
				report = ReportProcessor.Process( report );
				return RenderReport( report, deviceInfo, createStreamCallback );
			}
			catch( Exception )
			{
				return false;
			}
		}

		internal void ProcessPages( CompositionBase composition, RenderingItem report, CreateStream createStreamCallback, int startPage, int endPage, bool render )
		{
			float distance = 0f;
			float minimumCoordinate = 0f;

			composition.NewVerticalPage();
			// A startPage of 0 removes the page limit. Otherwise a new vertical page starts only
			// while the next page number stays within endPage. Example: endPage 3 allows the loop
			// while PageNumber is 0, 1 or 2.
			while( !report.Done && ( 0 == startPage || composition.PageNumber + 1 <= endPage ) )
			{
				composition.NextHorizontalPage();
				report.NewVerticalPage();
				report.CalculatePage( CompositionBase.Orientation.Vertical, out minimumCoordinate, out distance );
				do
				{
					report.NewHorizontalPage();
					report.CalculatePage( CompositionBase.Orientation.Horizontal, out minimumCoordinate, out distance );
					// The page width is set from the horizontal extent of the calculated items,
					// that is, their minimum coordinate plus their distance.
					composition.SetCalculatedWidth( minimumCoordinate + distance );
					if( render )
					{
						composition.MarkPageNonEmpty();
						report.RenderToPage( report.Measurements );
						composition.SendPhysicalPages();
					}
				} while( composition.NextHorizontalPage() );
				composition.NewVerticalPage();
			}

			if( report.Done )
			{
				// PageCount is only written when the whole report was laid out, so a run stopped
				// by endPage leaves it unchanged.
				composition.PageCount = composition.PageNumber;
			}
		}
	}
}

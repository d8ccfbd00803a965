/*
 * Image rendering extension named IMAGE. It builds a CompositionGdi and lays the report out twice:
 * a first pass with no page limit, no rendering and no graphics streaming runs to the end and so
 * sets the page count. After the composition is reset, a second pass renders the StartPage to
 * EndPage range taken from the composition's context.
 */
using Telerik.Reporting.Interfaces.Rendering;
using System.Collections;
using Telerik.Reporting.Interfaces.Attributes;

namespace Telerik.Reporting.ImageRendering
{
	[ExtensionNameAttribute( "IMAGE" )]
	[ExtensionLocalizedDescriptionAttribute( "Description" )]
	public class ImageReport : ImageRendererBase
	{
		protected override bool RenderReport( Telerik.Reporting.Report report, Hashtable deviceInfo, CreateStream createStreamCallback )
		{
			CompositionGdi composition = new CompositionGdi( report, deviceInfo, createStreamCallback );

			bool useTwoPasses = true;

			if( useTwoPasses )
			{
				composition.GraphicsStreamed = false;

				// Pass 1
				ProcessPages( composition, RenderingItemFactory.Create( report, null, composition ), createStreamCallback, 0, 0, false );

				// Pass 2
                composition.Reset();
				composition.GraphicsStreamed = true;
			}
			// A new item tree is built because the first tree finished Done, and reusing it would
			// end the page loop at once.
			ProcessPages( composition, RenderingItemFactory.Create( report, null, composition ), createStreamCallback, composition.Context.StartPage, composition.Context.EndPage, true );
			composition.End();

			return true;
		}
	}
}

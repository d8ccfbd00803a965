/*
 * Rendering item for a report's detail section; it adds nothing to the ReportSection behavior it
 * inherits.
 */
namespace Telerik.Reporting.ImageRendering
{
	internal class DetailSection : ReportSection
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public DetailSection( ReportItemBase source, RenderingItem parent, CompositionBase composition )
			: base( source, parent, composition )
		{
		}

	}
}

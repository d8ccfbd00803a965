using Telerik.Reporting.ImageRendering.Pdf;

namespace Telerik.Reporting.ImageRendering.Pdf.Filters
{
	/// <summary>
	/// Summary description for FilterParms.
	/// </summary>
	internal class FilterParms
	{
	}
}

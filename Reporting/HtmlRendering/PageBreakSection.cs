using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// Used to render a page break in the HTML
	/// </summary>
	internal class PageBreakSection : ReportSectionBase
	{
	}
}

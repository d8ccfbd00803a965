/*
 * Renders a report's sections as one HTML page into a stream obtained from the callback, building
 * the markup in a string first and then writing it as UTF-8 bytes.
 */
using System.IO;
using System.Text;
using System.Web.UI;
using System.Globalization;

using Telerik.Reporting.Interfaces.Rendering;

namespace Telerik.Reporting.HtmlRendering
{
	internal sealed class MhtmlDocument
	{
		Report report;
		HtmlRenderingContext htmlRenderingContext;

		public MhtmlDocument(Report report, HtmlRenderingContext renderingContext)
		{
			this.report = report;
			this.htmlRenderingContext = renderingContext;
		}

		public void Render(CreateStream createStreamCallback)
		{
			// The callback must return a MemoryStream or this cast throws; the part is named after
			// the report's type name.
			MemoryStream memStream = ( MemoryStream ) createStreamCallback(this.report.GetType().Name, string.Empty, Encoding.UTF8, "text/html");

			HtmlPage htmlPage = new HtmlPage(this.report.PageSettings, this.report.Style);

			// Items that are not sections reach AddSection as null.
			foreach (ReportItemBase reportItem in this.report.Items)
				htmlPage.AddSection(reportItem as ReportSectionBase);

			HtmlTextWriter htmlTW = 
                new HtmlTextWriter(new StringWriter(CultureInfo.InvariantCulture));

			htmlPage.Render(htmlTW, this.htmlRenderingContext);
			string result = htmlTW.InnerWriter.ToString();

			memStream.Write(Encoding.UTF8.GetBytes(result), 0, Encoding.UTF8.GetByteCount(result));
		}
	}
}

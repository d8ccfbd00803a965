using System.Collections;
using System.IO;
using System.Text;
using Telerik.Reporting;
using Telerik.Reporting.Drawing;
using Telerik.Reporting.HtmlRendering;
using Telerik.Reporting.Interfaces.Rendering;
using Xunit;

namespace Reporting.Tests
{
    public class HtmlRenderingTests
    {
        [Fact]
        public void ReportHeaderTextIsRenderedInsideTheReportTable()
        {
            Report report = new Report();
            ReportHeaderSection header = new ReportHeaderSection();
            header.Size = new SizeU(new Unit(6, UnitType.Cm), new Unit(1, UnitType.Cm));
            TextBox textBox = new TextBox();
            textBox.Size = new SizeU(new Unit(4, UnitType.Cm), new Unit(1, UnitType.Cm));
            textBox.Text = "Quarterly sales";
            header.Items.Add(textBox);
            report.Items.Add(header);

            Hashtable streams = new Hashtable();
            CreateStream createStream = delegate(string name, string extension, Encoding encoding, string mimeType)
            {
                MemoryStream stream = new MemoryStream();
                streams[name] = stream;
                return stream;
            };
            IRenderingExtension html = new HtmlRenderingExtension();

            Assert.True(html.Render(report, null, null, createStream));
            string page = Encoding.UTF8.GetString(((MemoryStream)streams["HtmlPage"]).ToArray());
            int table = page.IndexOf("<table id='ReportTable'");
            Assert.True(table >= 0);
            Assert.True(page.IndexOf("Quarterly sales") > table);
            Assert.True(page.IndexOf("Quarterly sales") < page.LastIndexOf("</table>"));
        }
    }
}

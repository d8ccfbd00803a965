/*
 * Helpers that build small reports measured in pixels and render them into memory. Text, Section
 * and Report create text boxes, 600 px wide sections and a zero-margin page 600 px wide. Sales
 * supplies five rows of region, city and amount. Render runs any rendering extension and collects
 * every stream it asks for into a Rendered record.
 */
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using Telerik.Reporting;
using Telerik.Reporting.Drawing;
using Telerik.Reporting.Interfaces.Rendering;

namespace Reporting.Tests
{
    /// <summary>
    /// Builds small reports in pixels and renders them into memory streams.
    /// </summary>
    internal static class TestReports
    {
        public static Unit Px(double value)
        {
            return new Unit(value, UnitType.Pixel);
        }

        /// <summary>
        /// Position and size are in pixels, and dataField defaults to an empty string.
        /// </summary>
        public static TextBox Text(string text, double left, double top, double width, double height, string dataField = "")
        {
            TextBox textBox = new TextBox();
            textBox.Text = text;
            textBox.DataField = dataField;
            textBox.Location = new PointU(Px(left), Px(top));
            textBox.Size = new SizeU(Px(width), Px(height));
            return textBox;
        }

        public static T Section<T>(double height, params ReportItemBase[] items) where T : ReportSectionBase, new()
        {
            T section = new T();
            // Every section is 600 px wide, which matches the page width that Report sets.
            section.Size = new SizeU(Px(600), Px(height));
            section.Items.AddRange(items);
            return section;
        }

        /// <summary>
        /// A report on a page whose body is the given height, with no margins.
        /// </summary>
        public static Report Report(double bodyHeight, params ReportItemBase[] sections)
        {
            Report report = new Report();
            report.PageSettings.PaperSize = new SizeU(Px(600), Px(bodyHeight));
            // With all margins at zero, bodyHeight is the whole paper height.
            report.PageSettings.Margins = new MarginsU(Px(0), Px(0), Px(0), Px(0));
            report.Items.AddRange(sections);
            return report;
        }

        /// <summary>
        /// The pagination tests depend on this row order: West and East alternate, and Seattle is
        /// both the first and the last row.
        /// </summary>
        public static DataTable Sales()
        {
            DataTable table = new DataTable();
            table.Columns.Add("Region", typeof(string));
            table.Columns.Add("City", typeof(string));
            table.Columns.Add("Amount", typeof(decimal));
            table.Rows.Add("West", "Seattle", 10.5m);
            table.Rows.Add("East", "Boston", 7m);
            table.Rows.Add("West", "Portland", 2.25m);
            table.Rows.Add("East", "Albany", 1m);
            table.Rows.Add("West", "Seattle", 4m);
            return table;
        }

        public static Rendered Render(IRenderingExtension extension, Report report, Hashtable deviceInfo = null)
        {
            Rendered rendered = new Rendered();
            // The extension calls this once per output stream. The name, MIME type and stream are
            // appended at the same index in the three lists, so Names[i] and MimeTypes[i] describe
            // Streams[i].
            CreateStream createStream = delegate(string name, string fileExtension, Encoding encoding, string mimeType)
            {
                MemoryStream stream = new MemoryStream();
                rendered.Names.Add(name);
                rendered.MimeTypes.Add(mimeType);
                rendered.Streams.Add(stream);
                return stream;
            };
            // The second argument is passed as null, and Result keeps the success flag the
            // extension returns.
            rendered.Result = extension.Render(report, null, deviceInfo, createStream);
            return rendered;
        }

        internal class Rendered
        {
            public bool Result;
            public List<string> Names = new List<string>();
            public List<string> MimeTypes = new List<string>();
            public List<MemoryStream> Streams = new List<MemoryStream>();

            public byte[] Bytes(int index)
            {
                // MemoryStream.ToArray copies the whole buffer whatever the stream position is, so
                // it works after the renderer has written.
                return this.Streams[index].ToArray();
            }

            public string Text(int index)
            {
                // Decodes the whole stream as UTF-8.
                return Encoding.UTF8.GetString(this.Bytes(index));
            }
        }
    }
}

/*
 * Tests for the image renderer. Reports built with TestReports are rendered to PNG streams, and
 * then either the resulting bitmaps are sampled pixel by pixel or the page layout is read back as
 * text. Pages hooks the report's NewPage event and each item's PreRender event to record which
 * texts land on which page, so each pagination test (page breaks, keep-together, group and page
 * headers and footers) compares a single string. Cities builds the shared five-row sales report,
 * whose detail and page heights decide how many rows fit on a page. The last test checks how
 * ContextSettings reads a device-info table.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using Telerik.Reporting;
using Telerik.Reporting.Drawing;
using ContextSettings = Telerik.Reporting.ImageRendering.ContextSettings;
using FormatEncoding = Telerik.Reporting.ImageRendering.FormatEncoding;
using ImageReport = Telerik.Reporting.ImageRendering.ImageReport;
using RendererFormat = Telerik.Reporting.ImageRendering.RendererFormat;
using Xunit;
using static Reporting.Tests.TestReports;

namespace Reporting.Tests
{
    public class ImageRenderingTests
    {
        /// <summary>
        /// Builds a device-info table that asks for PNG output. Each call returns a new table, so a
        /// test can add keys without affecting any other test.
        /// </summary>
        private static Hashtable Png()
        {
            Hashtable deviceInfo = new Hashtable();
            deviceInfo["OutputFormat"] = "PNG";
            return deviceInfo;
        }

        /// <summary>
        /// The sales as details of the given height holding a City text box, on pages whose body is
        /// pageHeight high.
        /// </summary>
        private static Report Cities(double pageHeight, double detailHeight, params ReportItemBase[] sections)
        {
            // The box is bound to the City column, so Pages records the bound city name, such as
            // "Seattle", for each detail row.
            TextBox city = Text("", 0, 0, 200, 20, "City");
            city.Name = "city";
            // The detail section is Items[0], which tests use to reach it and its text box. Extra
            // sections are appended after it.
            Report report = Report(pageHeight, Section<DetailSection>(detailHeight, city));
            report.Items.AddRange(sections);
            report.DataSource = Sales();
            return report;
        }

        /// <summary>
        /// The texts drawn on each page, pages separated by " | ".
        /// </summary>
        private static string Pages(Report report)
        {
            // Holds one list of texts per page. NewPage must add a page's list before that page's
            // items raise PreRender, because the PreRender handler appends to the last list.
            List<List<string>> pages = new List<List<string>>();
            report.NewPage += delegate(object sender, PageEventArgs e) { pages.Add(new List<string>()); };
            foreach (ReportItemBase section in report.Items)
            {
                foreach (ReportItemBase item in section.Items)
                {
                    // Every item is cast to TextBox, so any other item type fails here. Texts are
                    // recorded in the order the renderer raises PreRender, not in the order the
                    // sections appear in Items.
                    item.PreRender += delegate(object sender, EventArgs e) { pages[pages.Count - 1].Add(((TextBox)sender).Text); };
                }
            }
            Assert.True(Render(new ImageReport(), report, Png()).Result);
            // For example, two pages holding two rows and one row give "Seattle Boston |
            // Portland".
            return string.Join(" | ", pages.ConvertAll(page => string.Join(" ", page)));
        }

        [Fact]
        public void PngPagesAreDrawnWithTextBackgroundsAndBorders()
        {
            // Five 40-high rows on 120-high pages: three rows fit on page 1 and two on page 2,
            // which gives two streams.
            Report report = Cities(120, 40);
            TextBox city = (TextBox)report.Items[0].Items[0];
            city.Style.BorderStyle.Default = LineType.Solid;
            city.Style.BorderColor.Default = Color.Red;
            city.Style.BorderWidth.Default = Px(4);
            city.Style.BackgroundColor = Color.Blue;
            Hashtable deviceInfo = Png();
            deviceInfo["DpiX"] = 150;

            Rendered rendered = Render(new ImageReport(), report, deviceInfo);

            Assert.True(rendered.Result);
            Assert.Equal(new[] { "str#1", "str#2" }, rendered.Names.ToArray());
            // This is the second page's bitmap.
            Bitmap page = new Bitmap(rendered.Streams[1]);
            Assert.Equal(new Size(600, 120), page.Size);
            // Pixel (1,10) lies within the 4 px left border of the 200x20 city box at the page's
            // top-left. Pixel (100,17) is inside the border, so it shows the background. Pixel
            // (300,10) is right of the 200 px box.
            Assert.Equal(Color.Red.ToArgb(), page.GetPixel(1, 10).ToArgb());
            Assert.Equal(Color.Blue.ToArgb(), page.GetPixel(100, 17).ToArgb());
            Assert.Equal(Color.White.ToArgb(), page.GetPixel(300, 10).ToArgb());

            // The same table is reused, and limiting the range to page 1 yields a single stream.
            deviceInfo["StartPage"] = 1;
            deviceInfo["EndPage"] = 1;
            Assert.Equal(new[] { "str#1" }, Render(new ImageReport(), report, deviceInfo).Names.ToArray());
        }

        [Fact]
        public void SectionsBreakBeforeAndAfterAndAreKeptTogether()
        {
            // Five 20-high rows would all fit on one 120-high page, so every extra page comes from
            // the break setting.
            Report before = Cities(120, 20);
            ((ReportSection)before.Items[0]).PageBreak = PageBreak.Before;
            Report after = Cities(120, 20);
            ((ReportSection)after.Items[0]).PageBreak = PageBreak.After;
            Report split = Cities(120, 50);
            ((ReportSection)split.Items[0]).KeepTogether = false;

            Assert.Equal("Seattle | Boston | Portland | Albany | Seattle", Pages(before));
            // For PageBreak.After, only the start of the page list is checked.
            Assert.StartsWith("Seattle | Boston | Portland | Albany | Seattle", Pages(after));
            // With 50-high rows, two fit on a page (100 of 120), and a third would need 150.
            Assert.Equal("Seattle Boston | Portland Albany | Seattle", Pages(Cities(120, 50)));
            // Without KeepTogether, the third 50-high row starts in the 20 px left on page 1, so
            // Portland comes before the first separator.
            Assert.StartsWith("Seattle Boston Portland |", Pages(split));
        }

        [Fact]
        public void GroupsKeepTheirHeaderWithTheFirstDetail()
        {
            GroupHeaderSection header = Section<GroupHeaderSection>(20, Text("", 0, 0, 100, 20, "Region"));
            header.GroupKeepTogether = GroupKeepTogether.FirstDetail;
            // The report header (70), the group header (20) and the first 40-high detail add up to
            // 130, which is more than 120. With FirstDetail, the group header moves to page 2 with
            // its first detail instead of sitting alone below "r".
            Report report = Cities(120, 40, Section<ReportHeaderSection>(70, Text("r", 0, 0, 100, 20)), header);
            Group region = new Group();
            region.Grouping.Add(new Telerik.Reporting.Data.GroupExpression("Region"));
            region.GroupHeader = header;
            report.Groups.Add(region);

            // Page 2 holds the East header and its two 40-high rows, 100 of 120. The next group's
            // header and first row need another 60, which does not fit.
            Assert.StartsWith("r | East Boston Albany |", Pages(report));
        }

        [Fact]
        public void PageHeaderAndFooterFollowTheFirstAndLastPageFlags()
        {
            PageHeaderSection header = Section<PageHeaderSection>(20, Text("head", 0, 0, 100, 20));
            PageFooterSection footer = Section<PageFooterSection>(20, Text("foot", 0, 0, 100, 20));
            header.PrintOnFirstPage = false;
            footer.PrintOnLastPage = false;

            // Header, footer and rows are each 20 high on 80-high pages, and each page holds two
            // rows. Page 1 omits the header, the last page omits the footer, and the recorded
            // texts put the header and footer before the rows.
            Assert.Equal("foot Seattle Boston | head foot Portland Albany | head Seattle", Pages(Cities(80, 20, header, footer)));
        }

        [Fact]
        public void GroupFootersBreakBeforeThemselves()
        {
            GroupHeaderSection header = Section<GroupHeaderSection>(20, Text("", 0, 0, 100, 20, "Region"));
            GroupFooterSection footer = Section<GroupFooterSection>(20, Text("end", 0, 0, 100, 20));
            footer.PageBreak = PageBreak.Before;
            // A 300-high page holds every section, so the only page break comes from the footer
            // breaking before itself.
            Report report = Cities(300, 20, header, footer);
            Group region = new Group();
            region.Grouping.Add(new Telerik.Reporting.Data.GroupExpression("Region"));
            region.GroupHeader = header;
            region.GroupFooter = footer;
            report.Groups.Add(region);

            // The East footer "end" starts page 2, and the West group header follows it.
            Assert.StartsWith("East Boston Albany | end West", Pages(report));
        }

        private static Bitmap Filled(Color color, int width, int height)
        {
            // Makes a solid-colour bitmap to use as picture data. Its 8x6 size is smaller than the
            // 20x20 picture boxes.
            Bitmap bitmap = new Bitmap(width, height);
            using (Graphics graphics = Graphics.FromImage(bitmap))
            {
                graphics.Clear(color);
            }
            return bitmap;
        }

        [Fact]
        public void PicturesAreDrawnByTheirSizingWithoutAFrame()
        {
            Telerik.Reporting.PictureBox actual = new Telerik.Reporting.PictureBox();
            actual.ImageData = Filled(Color.White, 8, 6);
            actual.Location = new PointU(Px(10), Px(10));
            actual.Size = new SizeU(Px(20), Px(20));
            Telerik.Reporting.PictureBox centred = new Telerik.Reporting.PictureBox();
            centred.ImageData = Filled(Color.Red, 8, 6);
            // Centring the 8x6 image in the 20x20 box at (50,10) covers x 56–63 and y 17–22. So
            // (60,20) is red, while (51,11) shows the white page.
            centred.Sizing = ImageSizeMode.CenterImage;
            centred.Location = new PointU(Px(50), Px(10));
            centred.Size = new SizeU(Px(20), Px(20));
            // This picture box has no image and no size, and rendering must still succeed.
            Telerik.Reporting.PictureBox empty = new Telerik.Reporting.PictureBox();
            empty.Location = new PointU(Px(100), Px(10));
            Report report = Report(100, Section<ReportHeaderSection>(40, actual, centred, empty));

            Rendered rendered = Render(new ImageReport(), report, Png());

            Assert.True(rendered.Result);
            Bitmap page = new Bitmap(rendered.Streams[0]);
            // Pixel (11,11) is one pixel inside the first box. White there shows that no frame
            // line is drawn around the picture.
            Assert.Equal(Color.White.ToArgb(), page.GetPixel(11, 11).ToArgb());
            Assert.Equal(Color.White.ToArgb(), page.GetPixel(51, 11).ToArgb());
            Assert.Equal(Color.Red.ToArgb(), page.GetPixel(60, 20).ToArgb());
        }

        [Fact]
        public void GrowingTextPushesTheItemsBelowIt()
        {
            // Ten words in a 60 px wide box need several lines, so the box grows past its 20 px
            // height.
            TextBox note = Text("one two three four five six seven eight nine ten", 0, 0, 60, 20);
            TextBox below = Text("", 0, 20, 200, 20);
            below.Style.BackgroundColor = Color.Blue;
            Report report = Report(300, Section<ReportHeaderSection>(40, note, below));

            Bitmap page = new Bitmap(Render(new ImageReport(), report, Png()).Streams[0]);

            // Scans down column x=150, which is inside the blue box but right of the 60 px note,
            // for the first blue pixel. Reaching 300, the page height, means no blue was found,
            // and the assert fails. Blue starting below 40 means the box moved down by more than
            // its 20 px design offset.
            int top = 0;
            while (top < 300 && page.GetPixel(150, top).ToArgb() != Color.Blue.ToArgb())
            {
                top++;
            }
            Assert.True(top > 40 && top < 300, "blue starts at " + top);
        }

        [Fact]
        public void DetailsFillTwoColumnsBeforeANewPage()
        {
            Report report = Cities(120, 40);
            DetailSection detail = (DetailSection)report.Items[0];
            // Two 280 px columns with 40 px between them put the second column at x 320. Three
            // 40-high rows fit in each 120-high column, so the five rows fill both columns of one
            // page, and the second column holds two rows (y 0–80).
            detail.ColumnCount = 2;
            detail.ColumnSpacing = Px(40);
            detail.Width = Px(280);
            detail.Style.BackgroundColor = Color.Blue;

            Rendered rendered = Render(new ImageReport(), report, Png());

            Assert.Single(rendered.Streams);
            Bitmap page = new Bitmap(rendered.Streams[0]);
            // Pixel (330,70) is in the second column's second row, (300,70) is in the gap between
            // columns, and (330,110) is the empty third slot of the second column.
            Assert.Equal(Color.Blue.ToArgb(), page.GetPixel(330, 70).ToArgb());
            Assert.Equal(Color.White.ToArgb(), page.GetPixel(300, 70).ToArgb());
            Assert.Equal(Color.White.ToArgb(), page.GetPixel(330, 110).ToArgb());
        }

        [Fact]
        public void ContextSettingsReadDeviceInfoWithDefaults()
        {
            // Per the asserts, "jpeg" reads as JPEG, the string "150" and the int 200 both read as
            // DPI values, and the unreadable "two" and the long 3L both read as 0.
            ContextSettings settings = new ContextSettings(RendererFormat.IMAGE);
            Hashtable deviceInfo = new Hashtable();
            deviceInfo["OutputFormat"] = "jpeg";
            deviceInfo["DpiX"] = "150";
            deviceInfo["DpiY"] = 200;
            deviceInfo["StartPage"] = "two";
            deviceInfo["EndPage"] = 3L;
            settings.DeviceInfo = deviceInfo;

            Assert.Equal(FormatEncoding.JPEG, settings.OutputFormat);
            Assert.Equal(new[] { 150, 200, 0, 0 }, new[] { settings.DpiX, settings.DpiY, settings.StartPage, settings.EndPage });

            // Reassigning DeviceInfo re-reads the same table, and the number 5 reads as TIFF.
            deviceInfo["OutputFormat"] = 5;
            settings.DeviceInfo = deviceInfo;
            Assert.Equal(FormatEncoding.TIFF, settings.OutputFormat);

            // For the PDF renderer format, the output format is PDF even when the table has no
            // OutputFormat key.
            ContextSettings pdf = new ContextSettings(RendererFormat.PDF);
            pdf.DeviceInfo = new Hashtable { { "DpiX", 150 } };
            Assert.Equal(FormatEncoding.PDF, pdf.OutputFormat);
        }
    }
}

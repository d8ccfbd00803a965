/*
 * Tests HTML and MHTML output of sample sales reports: placement inside the report table, repeated
 * page sections and group headers, picture streams addressed by cid or by the base report URL,
 * page ranges from device info, culture-independent positions, multipart packing and NewPage
 * events. Render returns the streams with their names and MIME types. Stream 0 is the HTML page,
 * and any later streams hold the pictures it refers to.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Text;
using Telerik.Reporting;
using Telerik.Reporting.Data;
using Telerik.Reporting.HtmlRendering;
using Telerik.Reporting.Interfaces.Rendering;
using Xunit;
using static Reporting.Tests.TestReports;

namespace Reporting.Tests
{
    public class HtmlRenderingTests
    {
        [Fact]
        public void ReportHeaderTextIsRenderedInsideTheReportTable()
        {
            Report report = Report(1000, Section<ReportHeaderSection>(30, Text("Quarterly sales", 0, 0, 150, 30)));

            string page = Render(new HtmlRenderingExtension(), report).Text(0);

            // The id is matched with single quotes exactly as the renderer writes it. The text
            // must fall between this table's start and the last closing table tag.
            int table = page.IndexOf("<table id='ReportTable'");
            Assert.True(table >= 0);
            Assert.True(page.IndexOf("Quarterly sales") > table);
            Assert.True(page.IndexOf("Quarterly sales") < page.LastIndexOf("</table>"));
        }

        internal static Image Picture()
        {
            // The PNG stream is not disposed, because Image.FromStream needs its stream open for
            // the life of the image. Only the bitmap used for encoding is disposed.
            using (Bitmap bitmap = new Bitmap(8, 6))
            {
                MemoryStream png = new MemoryStream();
                bitmap.Save(png, ImageFormat.Png);
                return Image.FromStream(png);
            }
        }

        /// <summary>
        /// Page header and footer of 20, a report header of 40 with a picture, a Region group whose
        /// header repeats on every page and details of 40 for the five sales: two pages of 200.
        /// </summary>
        internal static Report SalesByRegion(double pageHeight)
        {
            PictureBox picture = new PictureBox();
            picture.ImageData = Picture();
            // Sized to the bitmap's 8 by 6 pixels.
            picture.Size = new Telerik.Reporting.Drawing.SizeU(Px(8), Px(6));
            GroupHeaderSection regionHeader = Section<GroupHeaderSection>(20, Text("", 0, 0, 200, 20, "Region"));
            // Makes the Region header print again on each page its group continues on.
            regionHeader.PrintOnEveryPage = true;
            Report report = Report(pageHeight,
                Section<PageHeaderSection>(20, Text("Header", 0, 0, 200, 20)),
                Section<PageFooterSection>(20, Text("Footer", 0, 0, 200, 20)),
                Section<ReportHeaderSection>(40, picture),
                regionHeader,
                Section<DetailSection>(40, Text("", 0, 0, 200, 20, "City")));
            Group region = new Group();
            region.Grouping.Add(new GroupExpression("Region"));
            region.Sorting.Add(new SortExpression("Region"));
            region.GroupHeader = regionHeader;
            report.Groups.Add(region);
            report.DataSource = Sales();
            return report;
        }

        private static int Count(string text, string part)
        {
            // Splitting on the part gives one piece more than the number of matches, for example
            // "a-b-c" split on "-" gives 3 pieces and 2 matches.
            return text.Split(new[] { part }, StringSplitOptions.None).Length - 1;
        }

        [Fact]
        public void HtmlRendersPagesWithRepeatedHeadersAndPictureStreams()
        {
            Rendered all = Render(new HtmlRenderingExtension(), SalesByRegion(200));
            string page = all.Text(0);

            // Only two streams: the page and one picture stream, whose generated name is read back
            // from Names.
            Assert.Equal(new[] { "HtmlPage", all.Names[1] }, all.Names.ToArray());
            Assert.Equal("image/png", all.MimeTypes[1]);
            Assert.Equal(Picture().Width, Image.FromStream(all.Streams[1]).Width);
            Assert.Contains("src=\"cid:" + all.Names[1] + "\"", page);
            // Both pages go into one HTML stream, with a single <hr/> between them.
            Assert.Equal(1, Count(page, "<hr/>"));
            Assert.Equal(2, Count(page, "Header"));
            Assert.Equal(2, Count(page, "Footer"));
            // West appears twice because the repeating Region header prints it again on the page
            // after its group starts.
            Assert.Equal(2, Count(page, "West"));
            Assert.Contains("var PageInfo = [, 2];", page);

            Hashtable deviceInfo = new Hashtable();
            // The start page is given as a string and the end page as an int, and the extension
            // accepts both.
            deviceInfo["StartPage"] = "2";
            deviceInfo["EndPage"] = 2;
            Rendered second = Render(new HtmlRenderingExtension(), SalesByRegion(200), deviceInfo);
            string secondPage = second.Text(0);

            // The picture sits in the report header on page one, so rendering only page 2 leaves
            // no picture stream.
            Assert.Single(second.Streams);
            Assert.Contains("Seattle", secondPage);
            Assert.DoesNotContain("Albany", secondPage);
            Assert.DoesNotContain("<hr/>", secondPage);
        }

        [Fact]
        public void PicturesAreCentredInvariantlyAndShrinkingTextKeepsItsStyleClass()
        {
            PictureBox picture = new PictureBox();
            picture.ImageData = Picture();
            picture.Sizing = Telerik.Reporting.Drawing.ImageSizeMode.CenterImage;
            picture.Size = new Telerik.Reporting.Drawing.SizeU(Px(13), Px(11));
            TextBox text = Text("Shrunk", 0, 20, 100, 20);
            text.CanGrow = false;
            text.CanShrink = true;
            text.Style.Color = Color.Red;
            // Has no image data. The test only requires that it renders without error beside the
            // other items.
            PictureBox empty = new PictureBox();
            empty.Location = new Telerik.Reporting.Drawing.PointU(Px(200), Px(0));
            CultureInfo culture = CultureInfo.CurrentCulture;
            // German culture uses a comma as decimal separator, which would turn 2.5 into "2,5".
            // The finally block restores the culture so that later tests are unaffected.
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            string page;
            try
            {
                page = Render(new HtmlRenderingExtension(), Report(100, Section<DetailSection>(40, picture, text, empty))).Text(0);
            }
            finally
            {
                CultureInfo.CurrentCulture = culture;
            }

            // Centring puts the 8 by 6 picture in its 13 by 11 box at offsets (13-8)/2 = 2.5 and
            // (11-6)/2 = 2.5, and they must be written with a dot.
            Assert.Contains("left:2.5px;top:2.5px", page);
            // Takes the last class attribute before the text, which is the class of the element
            // holding it, and checks that its style rule still carries the red color.
            string innerClass = page.Substring(0, page.IndexOf("Shrunk"));
            innerClass = innerClass.Substring(innerClass.LastIndexOf("class=\"") + 7);
            innerClass = innerClass.Substring(0, innerClass.IndexOf('"'));
            Assert.Matches("\\." + innerClass + " {[^}]*;color:red;", page);
        }

        [Fact]
        public void PicturesOfAPageAreAddressedThroughTheBaseReportUrl()
        {
            Hashtable deviceInfo = new Hashtable();
            deviceInfo["BaseReportUrl"] = "report.aspx?id=7";

            Rendered rendered = Render(new HtmlRenderingExtension(), SalesByRegion(200), deviceInfo);

            // The & in the stream address is written as &amp; inside the attribute, and the stream
            // name is appended as StreamID.
            Assert.Contains("src=\"report.aspx?id=7&amp;StreamID=" + rendered.Names[1] + "\"", rendered.Text(0));
        }

        [Fact]
        public void MhtmlPacksThePageAndItsPicturesIntoOneMultipartStream()
        {
            Rendered rendered = Render(new MHtmlRenderingExtension(), SalesByRegion(200));

            Assert.Equal(new[] { "multipart/related" }, rendered.MimeTypes.ToArray());
            // Splitting on the boundary gives the text before the first boundary, the page part,
            // the picture part and the text after the last boundary: four pieces.
            string[] parts = Encoding.ASCII.GetString(rendered.Bytes(0)).Split(new[] { "------=_NextPart_F22EB6AF_=------" }, StringSplitOptions.None);
            Assert.Equal(4, parts.Length);
            string page = Encoding.UTF8.GetString(Body(parts[1]));
            string pictureId = Header(parts[2], "Content-ID:");
            Assert.Equal("HtmlPage", Header(parts[1], "Content-ID:"));
            Assert.Contains("Content-Type: text/html", parts[1]);
            Assert.Contains("Content-Type: image/png", parts[2]);
            Assert.Contains("src=\"cid:" + pictureId + "\"", page);
            Assert.Contains("Seattle", page);
            // 8 is the width of the test bitmap, so this part holds the picture.
            Assert.Equal(8, Image.FromStream(new MemoryStream(Body(parts[2]))).Width);
        }

        private static string Header(string part, string name)
        {
            // Header names stand alone on a line in this output, with the value on the next line.
            string[] lines = part.Replace("\r", "").Split('\n');
            int index = Array.IndexOf(lines, name);
            return lines[index + 1].Trim();
        }

        private static byte[] Body(string part)
        {
            string body = part.Replace("\r", "");
            // The base64 body starts after the first blank line, and its line breaks are removed
            // before decoding.
            return Convert.FromBase64String(body.Substring(body.IndexOf("\n\n") + 2).Replace("\n", ""));
        }

        [Fact]
        public void PageEventsGiveEachPageItsNumberAndCount()
        {
            // A page height of 170 spreads the same report over three pages.
            Report report = SalesByRegion(170);
            List<string> pages = new List<string>();
            PageEventArgs current = null;
            // NewPage fires once per page with its number and the total. Keeping the last args
            // lets the footer handler read the current page.
            report.NewPage += delegate(object sender, PageEventArgs e)
            {
                current = e;
                pages.Add(e.PageNumber + "/" + e.PageCount);
            };
            TextBox footer = (TextBox)report.Items.FindItem(typeof(PageFooterSection)).Items[0];
            // Runs before the footer text box renders on each page and rewrites its text from the
            // current page.
            footer.PreRender += delegate(object sender, EventArgs e)
            {
                ((TextBox)sender).Text = "Page " + current.PageNumber + " of " + current.PageCount;
            };

            string[] rendered = Render(new HtmlRenderingExtension(), report).Text(0).Split(new[] { "<hr/>" }, StringSplitOptions.None);

            Assert.Equal(new[] { "1/3", "2/3", "3/3" }, pages.ToArray());
            Assert.Contains("Page 2 of 3", rendered[1]);
            // Each page shows only its own number, so page 2's text appears on no other page.
            Assert.DoesNotContain("Page 2 of 3", rendered[0] + rendered[2]);
            // After rendering, the report's own text box still reads "Footer", so the per-page
            // text does not persist on the original.
            Assert.Equal("Footer", footer.Text);
        }
    }
}

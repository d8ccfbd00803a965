/*
 * Tests the page-layout rules through HtmlReportProcessor without writing HTML, along with the
 * cell grid that Matrix builds for a section, renderer lookup in RenderingManager, the script
 * block of an empty page and when MHTML parts get a Content-ID. Paginate turns the processed pages
 * into short strings of section names, so each rule can be checked as one string. Grouped builds a
 * report whose single group holds every detail section passed to it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Telerik.Reporting;
using Telerik.Reporting.Data;
using Telerik.Reporting.HtmlRendering;
using Xunit;
using static Reporting.Tests.TestReports;

namespace Reporting.Tests
{
    public class HtmlRulesTests
    {
        /// <summary>
        /// The new() constraint lets the generic Section builder create the section, and the page
        /// break defaults to none.
        /// </summary>
        private static T Named<T>(string name, double height, PageBreak pageBreak = PageBreak.None) where T : ReportSection, new()
        {
            T section = Section<T>(height);
            section.Name = name;
            section.PageBreak = pageBreak;
            return section;
        }

        /// <summary>
        /// The names of the sections on each page, pages separated by " | "; the page header and
        /// footer are shown as ^ and _.
        /// </summary>
        private static string Paginate(Report report)
        {
            HtmlReportProcessor processor = new HtmlReportProcessor(report, new HtmlRenderingContext(null, new Hashtable()));
            List<string> pages = new List<string>();
            // Only the page model is walked, so no output stream is involved.
            foreach (HtmlPage page in processor.Pages)
            {
                List<string> names = new List<string>();
                // A page's header or footer is null when its first-page or last-page flag keeps it
                // off that page.
                if (null != page.PageHeader) names.Add("^");
                foreach (ReportSectionBase section in page.Sections) names.Add(section.Name);
                if (null != page.PageFooter) names.Add("_");
                pages.Add(string.Join(" ", names));
            }
            return string.Join(" | ", pages);
        }

        /// <summary>
        /// A processed report: one group instance of the given details, header and footer.
        /// </summary>
        private static Report Grouped(double pageHeight, GroupHeaderSection header, GroupFooterSection footer, params ReportItemBase[] sections)
        {
            Report report = Report(pageHeight, sections);
            Group group = new Group();
            group.GroupHeader = header;
            group.GroupFooter = footer;
            // Only detail sections become the group's details. Header and footer may be null for a
            // group without them.
            foreach (ReportItemBase section in sections)
            {
                if (section is DetailSection) group.Details.Add((DetailSection)section);
            }
            report.Groups.Add(group);
            return report;
        }

        [Fact]
        public void PagesBreakBeforeAfterAndWhenASectionDoesNotFit()
        {
            // On a page of 100: a and b take 60, c breaks before, d breaks after, and e breaks
            // after too but, being last, adds no empty page.
            Assert.Equal("a b | c d | e", Paginate(Grouped(100, null, null,
                Named<DetailSection>("a", 30), Named<DetailSection>("b", 30), Named<DetailSection>("c", 10, PageBreak.Before),
                Named<DetailSection>("d", 10, PageBreak.After), Named<DetailSection>("e", 10, PageBreak.After))));
            // a and b fill 80, and c's 40 would reach 120, over the page height of 100, so c moves
            // on.
            Assert.Equal("a b | c", Paginate(Grouped(100, null, null,
                Named<DetailSection>("a", 40), Named<DetailSection>("b", 40), Named<DetailSection>("c", 40))));
        }

        [Fact]
        public void GroupsKeepTogetherAndRepeatTheirHeadersAndFooters()
        {
            GroupHeaderSection header = Named<GroupHeaderSection>("h", 20);
            header.GroupKeepTogether = GroupKeepTogether.WholeGroup;
            Report kept = Grouped(100, header, null, Named<ReportHeaderSection>("r", 40), Named<DetailSection>("a", 30), Named<DetailSection>("b", 30));
            // r (40), h (20), a (30) and b (30) total 120. The whole group therefore moves to page
            // two instead of splitting after a.
            Assert.Equal("r | h a b", Paginate(kept));

            GroupHeaderSection repeatedHeader = Named<GroupHeaderSection>("h", 20);
            GroupFooterSection repeatedFooter = Named<GroupFooterSection>("f", 10);
            repeatedHeader.PrintOnEveryPage = true;
            repeatedFooter.PrintOnEveryPage = true;
            Report repeated = Grouped(100, repeatedHeader, repeatedFooter,
                Named<DetailSection>("a", 30), Named<DetailSection>("b", 30), Named<DetailSection>("c", 30));
            // h, a, b and f fill 90 of 100, so c needs a new page, where the header and footer
            // repeat around it.
            Assert.Equal("h a b f | h c f", Paginate(repeated));
        }

        [Fact]
        public void PageHeaderAndFooterFollowTheFirstAndLastPageFlags()
        {
            PageHeaderSection pageHeader = Section<PageHeaderSection>(10);
            PageFooterSection pageFooter = Section<PageFooterSection>(10);
            pageHeader.PrintOnFirstPage = false;
            pageFooter.PrintOnLastPage = false;
            Report report = Grouped(100, null, null, pageHeader, pageFooter,
                Named<DetailSection>("a", 50), Named<DetailSection>("b", 50), Named<ReportFooterSection>("z", 10));

            // Page one has no header: a (50) plus the footer (10) fits, but b would make 110. Page
            // two has the header, b and z but no footer, because it is the last page.
            Assert.Equal("a _ | ^ b z", Paginate(report));
            report.Items.FindItem(typeof(ReportFooterSection)).Visible = false;
            // The invisible report footer is left out, and the pages stay the same otherwise.
            Assert.Equal("a _ | ^ b", Paginate(report));
        }

        [Fact]
        public void APageWithoutScriptsRendersAnEmptyScriptBlock()
        {
            StringWriter output = new StringWriter();
            HtmlPage page = new HtmlPage(new Telerik.Reporting.Drawing.PageSettings(), new Telerik.Reporting.Drawing.Style());

            // Even a page with no items and no scripts writes a script element.
            page.Render(new System.Web.UI.HtmlTextWriter(output), new HtmlRenderingContext(null, new Hashtable()));

            Assert.Contains("<script type=\"text/javascript\">", output.ToString());
        }

        [Fact]
        public void MatrixSpansCoveredCellsAndMergesEmptyOnes()
        {
            // The item edges split the section into columns at 0, 100, 400 and 500 and rows at 0,
            // 20 and 40. "tall" spans both rows, and the two empty cells under "wide" merge into
            // one cell of colspan 2.
            ReportSectionBase section = Section<DetailSection>(40,
                Text("tall", 0, 0, 100, 40), Text("wide", 100, 0, 300, 20));
            section.Width = Px(500);

            Matrix matrix = new Matrix(section);

            MatrixRow top = matrix.Rows[0];
            MatrixRow bottom = matrix.Rows[1];
            Assert.Equal(new[] { 1, 2 }, new[] { top.Cells[0].Colspan, top.Cells[0].Rowspan });
            // This cell lies under "tall", so it is covered and not rendered.
            Assert.False(bottom.Cells[0].Render);
            Assert.Equal(2, bottom.Cells[1].Colspan);
            Assert.False(bottom.Cells[2].Render);
            Assert.Equal(new[] { 1, 1 }, new[] { top.Cells[2].Colspan, top.Cells[2].Rowspan });

            // Here the columns fall at 0, 100, 200, 300 and 400. The asserts check that merging
            // does not stretch "left" sideways or "top" downward over "under".
            ReportSectionBase beside = Section<DetailSection>(40, Text("tall", 100, 0, 100, 40),
                Text("left", 0, 20, 100, 20), Text("top", 300, 0, 100, 20), Text("under", 200, 20, 200, 20));
            beside.Width = Px(400);

            Matrix besideMatrix = new Matrix(beside);

            Assert.Equal(1, besideMatrix.Rows[1].Cells[0].Colspan);
            Assert.Equal(1, besideMatrix.Rows[0].Cells[3].Rowspan);
        }

        /// <summary>
        /// Does nothing, since the test compares renderers only by identity.
        /// </summary>
        private class Renderer : IReportItemRender
        {
            public void Render(ReportItemBase item, RenderingContext context)
            {
            }
        }

        private class NoteBox : TextBox
        {
        }

        /// <summary>
        /// Exposes the protected lookup so the test can call it.
        /// </summary>
        private class Manager : RenderingManager
        {
            public IReportItemRender Find(Type type)
            {
                return this.GetRegisteredRenderer(type);
            }
        }

        [Fact]
        public void RenderersAreFoundByTheNearestRegisteredBaseType()
        {
            Renderer itemRenderer = new Renderer();
            Renderer textRenderer = new Renderer();
            Renderer sectionRenderer = new Renderer();
            Manager manager = new Manager();
            manager.RegisterRenderer(typeof(ReportItem), itemRenderer);
            manager.RegisterRenderer(typeof(TextBox), textRenderer);
            manager.NeedRenderer += delegate(object sender, RenderingExtensionEventArgs args)
            {
                args.RenderingExtension = sectionRenderer;
            };

            // NoteBox takes the renderer of TextBox, its nearest registered base, and not the one
            // for ReportItem. DetailSection has nothing registered in its type chain, so the
            // NeedRenderer handler supplies its renderer.
            Assert.Same(textRenderer, manager.Find(typeof(NoteBox)));
            Assert.Same(itemRenderer, manager.Find(typeof(PictureBox)));
            Assert.Same(sectionRenderer, manager.Find(typeof(DetailSection)));
        }

        [Fact]
        public void MhtmlPartsGetAContentIdOnlyForPlainNames()
        {
            MemoryStream output = new MemoryStream();
            MhtmlWriter writer = new MhtmlWriter(output);
            MHtmlStreamManager streams = new MHtmlStreamManager();
            // The names are a plain name, a name with a dot and a name of 78 characters. Only the
            // first part gets a Content-ID.
            foreach (string name in new[] { "Page1", "logo.png", new string('a', 78) })
            {
                // One byte gives each part a body. The part written is always the stream just
                // created, which is the last in the list.
                streams.CreateStream(name, string.Empty, null, "image/png").WriteByte(1);
                writer.WriteMhtmlPart(streams.Streams[streams.Streams.Count - 1]);
            }

            // parts[0] is the text before the first boundary, so the three parts start at index 1.
            string[] parts = Encoding.ASCII.GetString(output.ToArray()).Split(new[] { "------=_NextPart_F22EB6AF_=------" }, StringSplitOptions.None);

            Assert.Contains("Content-ID:", parts[1]);
            Assert.Contains("filename=\"Page1\"", parts[1]);
            Assert.DoesNotContain("Content-ID:", parts[2]);
            Assert.DoesNotContain("Content-ID:", parts[3]);
        }
    }
}

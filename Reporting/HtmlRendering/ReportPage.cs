/*
 * Builds HTML output one page at a time. HtmlPage collects the sections placed on a page, reports
 * how much height is left for more, and writes a complete XHTML document. Render first renders the
 * page header, sections and footer into a string buffer by pointing the rendering context's shared
 * HtmlWriter at it, then writes the head with the CSS rules registered meanwhile, then copies the
 * buffer into the body table and appends the collected scripts. RaisePreRender walks the same
 * items in the same order, parents before children.
 */
using System;
using System.Collections.Generic;
using System.Web.UI;
using Telerik.Reporting;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.HtmlRendering
{
    internal class ReportPage
    {
        private PageHeaderSection pageHeaderSection;

        public PageHeaderSection PageHeader
        {
            get { return pageHeaderSection; }
            set { pageHeaderSection = value; }
        }

        private PageFooterSection pageFooterSection;

        public PageFooterSection PageFooter
        {
            get { return pageFooterSection; }
            set { pageFooterSection = value; }
        }

        private PageSettings pageSettings;
        private Style pageStyle;
        /// <summary>
        /// Protected, so a page is only created through a subclass such as HtmlPage.
        /// </summary>
        protected ReportPage(PageSettings pageSettings, Style pageStyle)
        {
            this.pageSettings = pageSettings;
            this.pageStyle = pageStyle;
        }
    }

    internal class HtmlPage : ReportPage
    {
        /// <summary>
        /// Sections in placement order, which is also the order they are rendered and pre-rendered
        /// in.
        /// </summary>
        List<ReportSectionBase> innerSections = new List<ReportSectionBase>();

        public List<ReportSectionBase> Sections
        {
            get { return innerSections; }
        }

        /// <summary>
        /// Set in the constructor; with default PageSettings it is 1056 - 96 - 96 = 864 px, fixed
        /// for the page's lifetime.
        /// </summary>
        private Unit emptyPageHeight = Unit.Empty;

        public bool IsEmpty
        {
            get { return innerSections.Count == 0; }
        }

        /// <summary>
        /// Becomes false on the first AddSection and is not reset by Clear, so after Clear a page
        /// can be empty yet not new.
        /// </summary>
        public bool IsNew = true;

        public HtmlPage(PageSettings pageSettings, Style pageStyle)
            : base(pageSettings, pageStyle)
        {
            // Usable height is the paper height minus the top and bottom margins.
            emptyPageHeight = pageSettings.PaperSize.Height - pageSettings.Margins.Top - pageSettings.Margins.Bottom;
        }

        public void AddSection(ReportSectionBase reportSection)
        {
            this.IsNew = false;
            this.innerSections.Add(reportSection);
        }

        /// <summary>
        /// Space left after the sections, header and footer. It can be negative when a section was
        /// placed without fitting.
        /// </summary>
        public Unit AvailableHeight
        {
            get
            {
                // Recomputed on every read; e.g. 864 px less sections of 300 and 200 plus a 50 px
                // header and a 50 px footer leaves 264 px. Units of mixed types sum in pixels.
                Unit sectionHeight = Unit.Zero;

                foreach (ReportSectionBase section in innerSections)
                {
                    sectionHeight += section.Height;
                }

                if (null != PageHeader)
                    sectionHeight += PageHeader.Height;
                if (null != PageFooter)
                    sectionHeight += PageFooter.Height;

                return emptyPageHeight - sectionHeight;
            }
        }
        
        /// <summary>
        /// Sends every item render to bodyWriter, then restores the original writer so later
        /// renders go to the right place.
        /// </summary>
        public void RenderBodyInternal(HtmlRenderingContext renderingContext, HtmlWriter bodyWriter)
        {
            // The original writer is saved here and reinstated only after the footer row and the
            // flush.
            HtmlWriter primaryWriter = renderingContext.HtmlWriter;
            renderingContext.HtmlWriter = bodyWriter;

            if (null != PageHeader)
            {
                // Every part gets its own table row and cell, so header, each section and footer
                // stack vertically inside ReportTable.
                bodyWriter.WriteLine("<tr><td>");
                renderingContext.Render(PageHeader);
                bodyWriter.WriteLine("</td></tr>");
            }

            foreach (ReportSectionBase section in this.innerSections)
            {
                bodyWriter.WriteLine("<tr><td>");
                if (section is PageBreakSection)
                {
                    // Page breaks inside a merged page are drawn as a horizontal rule.
                    renderingContext.HtmlWriter.WriteLine("<hr/>");
                }
                else
                {
                    renderingContext.Render(section);
                }

                bodyWriter.WriteLine("</td></tr>");
            }

            if (null != PageFooter)
            {
                bodyWriter.WriteLine("<tr><td>");
                renderingContext.Render(PageFooter);
                bodyWriter.WriteLine("</td></tr>");
            }

            // Flushes the buffer writer, which is still installed, before the original writer is
            // put back.
            renderingContext.HtmlWriter.Flush();
            renderingContext.HtmlWriter = primaryWriter;
        }

        public void Clear()
        {
            this.innerSections.Clear();
        }

        private List<string> scripts;
        public List<string> Scripts
        {
            get
            {
                // Created on first access, so the getter never returns null.
                if (null == scripts)
                {
                    scripts = new List<string>();
                }

                return scripts;
            }
        }

        private void RenderHeader(System.Web.UI.HtmlTextWriter writer, HtmlRenderingContext htmlRenderingContext)
        {
            writer.WriteLine("<head>");
            writer.WriteLine("<title>");
            writer.WriteLine("[ReportName]");
            writer.WriteLine("</title>");

            // Any non-null IsMHTML entry, whatever its value, adds the META lines that carry the
            // url entry from DeviceInfo.
            if (null != htmlRenderingContext.DeviceInfo["IsMHTML"])
            {
                string url = (string)htmlRenderingContext.DeviceInfo["url"];
                writer.WriteLine("<META http-equiv=\"Content-Type\" content=\"text/html; charset=utf-8\">");
                writer.WriteLine("<META http-equiv=\"Content-Style-Type\" content=\"text/css\">");
                writer.WriteLine("<META http-equiv=\"Content-Script-Type\" content=\"text/javascript\">");
                writer.WriteLine(string.Format("<META HTTP-EQUIV=\"Location\" CONTENT=\"{0}\">", url));
                writer.WriteLine(string.Format("<META HTTP-EQUIV=\"Uri\" CONTENT=\"{0}\">", url));
            }

            writer.WriteLine("<style type='text/css'>");
            // Each entry gives one rule; value s1 with key "color:Red;" gives ".s1 { color:Red;
            // }", the doubled braces being literal braces in string.Format.
            foreach (System.Collections.DictionaryEntry style in htmlRenderingContext.StyleManager.Styles)
            {
                // The style table maps CSS text to a class name: the key is the declarations and
                // the value is the class.
                writer.WriteLine(string.Format(".{0} {{ {1} }}", style.Value, style.Key));
            }
            writer.WriteLine("</style>");

            writer.WriteLine("</head>");
        }

        public void Render(HtmlTextWriter writer, HtmlRenderingContext renderingContext)
        {
            writer.WriteLine("<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.1//EN\" \"http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd\">");
            writer.WriteLine("<html>");

            // The body is written first into a buffer so styles registered while rendering items
            // exist before the head and its CSS are written.
            HtmlWriter bodyWriter = new HtmlWriter(new System.Web.UI.HtmlTextWriter(new System.IO.StringWriter()), 0);

            RenderBodyInternal(renderingContext, bodyWriter);

            RenderHeader(writer, renderingContext);
            RenderBody(writer, renderingContext, bodyWriter);
            writer.WriteLine("</html>");

            writer.Flush();
        }

        private void RenderBody(HtmlTextWriter primaryWriter, HtmlRenderingContext htmlRenderingContext, HtmlTextWriter bodyWriter)
        {
            primaryWriter.WriteLine("<body style='margin: 0px 0px 0px 0px'>");
            primaryWriter.WriteLine("<table id='ReportTable' style='border: solid 0px red' cellspacing='0' cellpadding='0'>");

            // Render always passes its buffer; a null bodyWriter renders straight into
            // primaryWriter instead.
            if (null != bodyWriter)
            {
                // Unwraps two levels, HtmlWriter to HtmlTextWriter to the StringWriter, whose
                // ToString gives the buffered text; this matches the writer chain built in Render.
                primaryWriter.Write(((HtmlTextWriter)bodyWriter.InnerWriter).InnerWriter.ToString());
            }
            else
            {
                this.RenderBodyInternal(htmlRenderingContext, new HtmlWriter(primaryWriter, 0));
            }

            primaryWriter.WriteLine("</table>");

            RenderScripts(primaryWriter);
            primaryWriter.WriteLine("</body>");
        }

        private void RenderScripts(HtmlTextWriter writer)
        {
            // The script element is written even when no scripts were added, leaving it empty.
            writer.AddAttribute("type", "text/javascript");
            writer.RenderBeginTag(HtmlTextWriterTag.Script);
            foreach (string script in this.Scripts)
            {
                writer.WriteLine(script);
            }
            writer.RenderEndTag();
        }

        internal void RaisePreRenderRecursive(ReportItemBase reportItem)
        {
            // Depth first: an item raises its event before any of its children, and children
            // follow Items order.
            reportItem.RaisePreRender(EventArgs.Empty);

            foreach (ReportItem item in reportItem.Items)
            {
                this.RaisePreRenderRecursive(item);
            }
        }

        internal void RaisePreRender()
        {
            // Same order as RenderBodyInternal: page header, the sections including page breaks,
            // then the page footer.
            if (null != PageHeader)
            {
                RaisePreRenderRecursive(PageHeader);
            }
            
            foreach (ReportSectionBase item in this.innerSections)
            {
                this.RaisePreRenderRecursive(item);
            }

            if (null != PageFooter)
            {
                RaisePreRenderRecursive(PageFooter);
            }
        }
    }
}

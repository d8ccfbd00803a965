/*
 * Adapts the general item-renderer interface to HTML by casting the context to
 * HtmlRenderingContext and forwarding the call to the abstract Render.
 */
using System.Web.UI;
using Telerik.Reporting;

namespace Telerik.Reporting.HtmlRendering
{
    internal abstract class HtmlItemRender : IReportItemRender
    {
        protected abstract void Render(ReportItemBase item, HtmlRenderingContext context);

        void IReportItemRender.Render(ReportItemBase item, RenderingContext context)
        {
            Render(item, (HtmlRenderingContext)context);
        }
    }
}

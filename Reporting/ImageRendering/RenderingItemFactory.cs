/*
 * Maps a report definition item to its rendering counterpart by runtime type. The first matching
 * type test wins, so ReportSectionBase acts as the fallback for section kinds not matched earlier.
 * Any other item kind yields null, which callers receive unchanged.
 */
namespace Telerik.Reporting.ImageRendering
{
    internal static class RenderingItemFactory
    {
        internal static RenderingItem Create(ReportItemBase source, RenderingItem parent, CompositionBase composition)
        {
            if (source is Telerik.Reporting.Report) return new Report(source, parent, composition);
            else if (source is Telerik.Reporting.PageSection) return new PageSection(source, parent, composition);
            else if (source is Telerik.Reporting.DetailSection) return new DetailSection(source, parent, composition);
            else if (source is Telerik.Reporting.GroupSection) return new GroupSection(source, parent, composition);
            else if (source is Telerik.Reporting.ReportSection) return new ReportSection(source, parent, composition);
            else if (source is ReportSectionBase) return new RenderingSection(source, parent, composition);
            else if (source is Telerik.Reporting.TextBox) return new TextBox(source, parent, composition);
            else if (source is Telerik.Reporting.PictureBox) return new PictureBox(source, parent, composition);
            else return null;
        }
    }
}

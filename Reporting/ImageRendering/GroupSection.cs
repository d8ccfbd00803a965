/*
 * Group header or footer section whose OnEveryPage reads PrintOnEveryPage from its source, so that
 * source must be a report-model GroupSection.
 */
namespace Telerik.Reporting.ImageRendering
{
    internal class GroupSection : ReportSection
    {
        internal bool OnEveryPage
        {
            get { return ((Telerik.Reporting.GroupSection)this.source).PrintOnEveryPage; }
        }

        internal GroupSection(ReportItemBase source, RenderingItem parent, CompositionBase composition)
            : base(source, parent, composition)
        {
        }
    }
}

/*
 * Page header or footer section. Its constructor registers it on the parent as PageHeader or
 * PageFooter according to the source section type, so the parent must be a Report or the cast
 * throws. OnFirstPage and OnLastPage read the source's print flags and are false when there is no
 * source.
 */
namespace Telerik.Reporting.ImageRendering
{
	internal class PageSection : RenderingSection
	{
		internal bool OnFirstPage
		{
			get { return null != source && ((Telerik.Reporting.PageSection)source).PrintOnFirstPage; }
		}

		internal bool OnLastPage
		{
			get { return null != source && ((Telerik.Reporting.PageSection)source).PrintOnLastPage; }
		}

		internal PageSection(ReportItemBase source, RenderingItem parent, CompositionBase composition)
            : base( source, parent, composition )
		{
			Report report = (Report) parent;
			if( source is Telerik.Reporting.PageHeaderSection )
			{
				report.PageHeader = this;
			}
			else if( source is Telerik.Reporting.PageFooterSection )
			{
				report.PageFooter = this;
			}
		}
	}
}

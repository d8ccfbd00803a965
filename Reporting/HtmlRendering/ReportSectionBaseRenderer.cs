using System.Resources;
namespace Telerik.Reporting.HtmlRendering
{
    using Telerik.Reporting.Drawing;

    /// <summary>
	/// This is a base class which renders ReportSectionBase object (e.g DetailSection, PageHeader, GroupHeader)
	/// </summary>
	internal abstract class ReportSectionBaseRenderer : HtmlItemRender
	{
		/// <summary>
		/// Every section kind is laid out the same way through a Matrix built from the section; the
		/// subclasses only bind a renderer to each section type.
		/// </summary>
		protected override void Render(ReportItemBase item, HtmlRenderingContext context)
		{
			ReportSectionBase section = (ReportSectionBase) item;
			Matrix matrix = new Matrix(section);
			matrix.Render(context);
		}
	}

	/// <summary>
	/// Used to render objects of type ReportHeaderSection
	/// </summary>
	internal class ReportHeaderRenderer : ReportSectionBaseRenderer
	{
	}

    /// <summary>
	/// Used to render objects of type ReportFooterSection
	/// </summary>
	internal class ReportFooterRenderer : ReportSectionBaseRenderer
	{
	}

	/// <summary>
	/// Used to render objects of type PageHeaderSection
	/// </summary>
	internal class PageHeaderRenderer : ReportSectionBaseRenderer
	{
	}

	/// <summary>
	/// Used to render objects of type PageFooterSection
	/// </summary>
	internal class PageFooterRenderer : ReportSectionBaseRenderer
	{
	}

	/// <summary>
	/// Used to render objects of type DetailSection
	/// </summary>
	internal class DetailRenderer : ReportSectionBaseRenderer
	{
	}

	/// <summary>
	/// Used to render objects of type GroupHeaderSection
	/// </summary>
	internal class GroupHeaderRenderer : ReportSectionBaseRenderer
	{
	}

	/// <summary>
	/// Used to render objects of type GroupFooterSection
	/// </summary>
	internal class GroupFooterRenderer : ReportSectionBaseRenderer
	{
	}
}

namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// This interface is implemented by all classes extending the rendering functionality
	/// </summary>
	public interface IReportItemRender
	{		
		/// <summary>
		/// Renders one report item into the given context.
		/// </summary>
		void Render(ReportItemBase item, RenderingContext context);
	}
}

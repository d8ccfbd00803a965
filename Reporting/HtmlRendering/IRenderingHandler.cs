namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// An implementation of this interface is returned by the IRenderingExtension.Render method
	/// to control the rendering process
	/// </summary>
	internal interface IRenderingHandler
	{
		/// <summary>
		/// Called at the start and end of each rendered page.
		/// </summary>
		void OnNewPage();
		void OnEndPage();
	}
}

/*
 * Event arguments carrying a Type fixed at construction and a settable IReportItemRender that
 * handlers may fill in.
 */
using System;

namespace Telerik.Reporting.HtmlRendering
{
	public delegate void RenderingExtensionEventHandler(object sender, RenderingExtensionEventArgs args);

	public class RenderingExtensionEventArgs : EventArgs
	{
		Type type;
		IReportItemRender renderingExtension;

		public RenderingExtensionEventArgs(Type type)
		{
			this.type = type;
		}

		public Type Type
		{
			get { return this.type; }
		}

		public IReportItemRender RenderingExtension
		{
			get { return this.renderingExtension; }
			set { this.renderingExtension = value; }
		}
	}
}

/*
 * Base for rendering items that have no source report item: it always passes null as the source to
 * RenderingItem.
 */
namespace Telerik.Reporting.ImageRendering
{
	internal abstract class DummyRenderingItem : RenderingItem
	{
		protected DummyRenderingItem(RenderingItem parent, CompositionBase composition)
            : base( null, parent, composition )
		{
		}
	}
}

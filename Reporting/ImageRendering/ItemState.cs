/*
 * Snapshot of a rendering item's left, top, width, height, DeltaX, DeltaY and status flags. Save
 * copies them from the item's Measurement and Restore writes them back, so a layout attempt can be
 * undone. Vertical state and padding are not captured. Both methods are virtual, and containers
 * save their state through ContainerItemState.
 */
namespace Telerik.Reporting.ImageRendering
{
    internal class ItemState
    {
        private float left = 0;
        private float top = 0;
        private float width = 0;
        private float height = 0;
        private float deltaX = 0;
        private float deltaY = 0;
        private uint state = 0;

        internal ItemState()
        {
        }

        internal virtual void Save(RenderingItem item)
        {
            Measurement measurement = item.Measurements;

            left = measurement.Left;
            top = measurement.Top;
            width = measurement.Width;
            height = measurement.Height;
            deltaX = measurement.DeltaX;
            deltaY = measurement.DeltaY ;
            state = measurement.InternalState ;
        }

        internal virtual void Restore(RenderingItem item)
        {
            Measurement measurement = item.Measurements;

            measurement.Left = left;
            measurement.Top = top;
            measurement.Width = width;
            measurement.Height = height;
            measurement.DeltaX = deltaX;
            measurement.DeltaY = deltaY;
            measurement.InternalState = state;
        }
    }
}

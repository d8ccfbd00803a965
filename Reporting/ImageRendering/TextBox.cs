/*
 * Rendering item for a text box. It copies the source bounds and builds a canvas font from the
 * style and the word-wrap setting. In the vertical pass it resizes to fit its text when the source
 * allows growing or shrinking. Hidden text boxes go through AdjustHiddenItem instead. Render draws
 * the base item, then the text in the client rectangle.
 */
using System.Drawing;

namespace Telerik.Reporting.ImageRendering
{
    internal class TextBox : RenderingItem
    {
        private CanvasBase.Font font;

        private Telerik.Reporting.TextBox SourceTextBox
        {
            get { return source as Telerik.Reporting.TextBox; }
        }

        internal TextBox(ReportItemBase source, RenderingItem parent, CompositionBase composition)
            : base(source, parent, composition)
        {
            Measurements.Bounds = SourceTextBox.Bounds;
            font = this.composition.Canvas.CreateFont(SourceTextBox.Style);
            
            font.WordWrap = SourceTextBox.WordWrap;
        }

        protected override void CalculateItemMeasurement(CompositionBase.Orientation orientation)
        {
            if (!source.Visible)
            {
                AdjustHiddenItem(orientation);
            }
            else
            {
                if (CompositionBase.Orientation.Vertical == orientation)
                {
                    string text = SourceTextBox.Text;
                    if (SourceTextBox.CanGrow || SourceTextBox.CanShrink)
                    {
                        // The width is fixed to the client width and the height unbounded, so the
                        // measured height is what the wrapped text needs.
                        SizeF textSize = composition.Canvas.MeasureString(text, font, new SizeF(Measurements.ClientWidth, float.MaxValue));
                        float height = Measurements.PadTop + textSize.Height + Measurements.PadBottom;
                        float delta = height - Measurements.Height;
                        // The tolerance 0.009 ignores tiny differences. Example: current height
                        // 20, padding 2 and 2. Text 30 gives 34, delta 14, so the box grows when
                        // CanGrow. Text 10 gives 14, delta −6, so it shrinks only when CanShrink.
                        if ((SourceTextBox.CanShrink && delta < 0.009)
                            || (SourceTextBox.CanGrow && delta > 0.009)
                            )
                        {
                            Measurements.AdjustHeightTo(height);
                        }
                    }
                }
                base.CalculateItemMeasurement(orientation);
                // Keep-together handling runs after the size is final for this orientation.
                base.KeepTogether(orientation);
            }
        }

        protected override void Render(Measurement parentClipBorder)
        {
            base.Render(parentClipBorder);
            composition.Canvas.DrawString(SourceTextBox.Text, font, Measurements.ClientRectangle);
        }
    }
}

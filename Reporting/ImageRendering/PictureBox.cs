/*
 * Rendering item for a picture box. Its bounds come from the source; when the source uses AutoSize
 * and has an image, it resizes to the image plus padding, then runs base measurement and
 * keep-together. It draws the image into its client rectangle after the base rendering.
 */
using System.Drawing;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.ImageRendering
{
	internal class PictureBox : RenderingItem
	{
		private Telerik.Reporting.PictureBox SourcePictureBox
		{
			get { return source as Telerik.Reporting.PictureBox; }
		}

		public PictureBox( ReportItemBase source, RenderingItem parent, CompositionBase composition )
            : base( source, parent, composition )
		{
			Measurements.Bounds = SourcePictureBox.Bounds;
		}

		protected override void CalculateItemMeasurement( CompositionBase.Orientation orientation )
		{
			// Hidden pictures go through AdjustHiddenItem and skip sizing and keep-together.
			if( !source.Visible ) 
			{
				AdjustHiddenItem( orientation );
				return;
			}
			System.Drawing.Image image =  SourcePictureBox.ImageData;

			// AutoSize sizing shows the image at native size, so the item grows or shrinks to the
			// image plus padding. A box without an image keeps its size.
			if( null != image && Telerik.Reporting.Drawing.ImageSizeMode.AutoSize == SourcePictureBox.Sizing ) 
			{
				// Example: a 120 by 80 image with padding of 5 on every side gives a width of 130
				// and a height of 90, and DeltaX and DeltaY record the change.
				Measurements.AdjustWidthTo( Measurements.PadLeft + image.Width + Measurements.PadRight );
				Measurements.AdjustHeightTo( Measurements.PadTop + image.Height + Measurements.PadBottom );
			}
			base.CalculateItemMeasurement( orientation );
            base.KeepTogether(orientation);
		}

		protected override void Render(Measurement parentClipBorder)
		{
			base.Render(parentClipBorder);

			// The image is drawn inside the padding using the source's sizing mode; with no image
			// only the base rendering appears.
			if( null != SourcePictureBox.ImageData )
				composition.Canvas.DrawImage( SourcePictureBox.ImageData, Measurements.ClientRectangle, SourcePictureBox.Sizing );
		}
	}
}

/*
 * Immutable pair of a glyph index and its width, set only by the constructor.
 */
using Telerik.Reporting.ImageRendering.Pdf;

namespace Telerik.Reporting.ImageRendering.Pdf.Fonts.TrueType
{
	/// <summary>
	/// Summary description for GlyphInfo.
	/// </summary>
	internal struct GlyphInfo
	{
		private int glyph;
		private int width;

		public GlyphInfo(int glyph, int width)
		{
			this.glyph = glyph;
			this.width = width;
		}

		public int Glyph
		{
			get { return this.glyph; }
		}

		public int Width
		{
			get { return this.width; }
		}
	}
}

/*
 * Reads one horizontal metric record from the font's current position: an unsigned advance width,
 * then a signed left side bearing, 4 bytes total.
 */
using System;


namespace Telerik.Reporting.ImageRendering.Pdf.Fonts.TrueType
{
	/// <summary>
	/// Summary description for HorizontalMetrics.
	/// </summary>
	internal class HorizontalMetrics
	{
		public ushort advanceWidth;
		public short  lsb;


		public HorizontalMetrics(FontProgram program)
		{
			Read(program);
		}

		public void Read(FontProgram program)
		{
			try
			{
				this.advanceWidth = program.ReadUFWord();
				this.lsb = program.ReadFWord();
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
	}
}

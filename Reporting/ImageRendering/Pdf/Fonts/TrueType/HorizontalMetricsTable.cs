/*
 * Reads the hmtx table: numberOfHMetrics full metric records, then one bearing for every remaining
 * glyph.
 */
using System;


namespace Telerik.Reporting.ImageRendering.Pdf.Fonts.TrueType
{
	/// <summary>
	/// Summary description for HorizontalMetricsTable.
	/// </summary>
	internal class HorizontalMetricsTable
	{
		public const string Tag = "hmtx";

		public HorizontalMetrics[] metrics;

		public short[] leftSideBearing;


		public HorizontalMetricsTable(FontProgram program)
		{
			Read(program);
		}

		public void Read(FontProgram program)
		{
			try
			{
				HorizontalHeaderTable hhea = program.hhea;
				MaximumProfileTable maxp = program.maxp;

				// If either header table is missing, both arrays stay null.
				if ((hhea != null) && (maxp != null))
				{
					int n = hhea.numberOfHMetrics;
					// For example, numGlyphs 10 with numberOfHMetrics 3 gives 3 metric records
					// followed by 7 bearings; when m is 0 or less, leftSideBearing stays null.
					int m = maxp.numGlyphs - n;

					// read metrics
					this.metrics = new HorizontalMetrics[n];
					for (int i = 0; i < n ; i++)
					{
						this.metrics[i] = new HorizontalMetrics(program);
					}

					if (m > 0)
					{
						this.leftSideBearing = new short[m];
						for (int i = 0; i < m ; i++) 
						{
							this.leftSideBearing[i] = program.ReadFWord();
						}
					}
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
	}
}

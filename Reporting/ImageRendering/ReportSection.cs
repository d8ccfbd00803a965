namespace Telerik.Reporting.ImageRendering
{
	internal class ReportSection : RenderingSection
	{
		/// <summary>
		/// Determines if the report section should be kept entirely on one page
		/// </summary>
        protected override bool ShouldKeepTogether
		{
			get { return keepTogether; }
		}

		/// <summary>
		/// Determines if the page break at the start of the report section should be honored
		/// </summary>
		internal override bool ShouldPageBreakAtStart
		{
			// PageBreak is a flags value, so a section can break both before and after.
			get { return ( Telerik.Reporting.PageBreak.Before & pageBreak ) != 0; }
		}

		/// <summary>
		/// Determines if the page break at the end of the report section should be honored
		/// </summary>
		internal override bool ShouldPageBreakAtEnd
		{
			get { return ( Telerik.Reporting.PageBreak.After & pageBreak ) != 0; }
		}

        internal ReportSection(ReportItemBase source, RenderingItem parent, CompositionBase composition)
            : base(source, parent, composition)
		{
            Telerik.Reporting.ReportSection section = (Telerik.Reporting.ReportSection)this.source;
			// Read once at construction, so later changes on the report definition are ignored.
			this.keepTogether = section.KeepTogether;
			this.pageBreak = section.PageBreak;
		}

        private bool keepTogether = false;
        private Telerik.Reporting.PageBreak pageBreak;
	}
}

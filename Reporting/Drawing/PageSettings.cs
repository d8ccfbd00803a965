/*
 * Page layout values for a report: paper size, margins, an orientation flag and the paper kind,
 * all lengths in Unit values that renderers read, e.g. HtmlPage subtracts the top and bottom
 * margins from the paper height.
 */
using System.Drawing.Printing;

namespace Telerik.Reporting.Drawing
{
    public class MarginsU
    {
        private Unit top;
        private Unit bottom;
        private Unit left;
        private Unit right;

        /// <summary>
        /// Parameters run top, bottom, left, right, not the clockwise CSS order.
        /// </summary>
        public MarginsU(Unit top, Unit bottom, Unit left, Unit right)
        {
            this.top = top;
            this.bottom = bottom;
            this.left = left;
            this.right = right;
        }

        public Unit Top
        {
            get { return this.top; }
            set { this.top = value; }
        }

        public Unit Bottom
        {
            get { return this.bottom; }
            set { this.bottom = value; }
        }

        public Unit Left
        {
            get { return this.left; }
            set { this.left = value; }
        }

        public Unit Right
        {
            get { return this.right; }
            set { this.right = value; }
        }
    }

    /// <summary>
    /// Letter paper with one-inch margins unless set otherwise.
    /// </summary>
    public class PageSettings
    {
        /// <summary>
        /// 96 pixels, which is one inch at the 96-per-inch rate Unit uses.
        /// </summary>
        private static readonly Unit Inch = new Unit(96, UnitType.Pixel);

        /// <summary>
        /// 816 by 1056 pixels is 8.5 by 11 inches; being a struct, PaperSize must be replaced as a
        /// whole, since setting Width on the property's returned copy does not compile.
        /// </summary>
        private SizeU paperSize = new SizeU(new Unit(816, UnitType.Pixel), new Unit(1056, UnitType.Pixel));
        private MarginsU margins = new MarginsU(Inch, Inch, Inch, Inch);
        private bool landscape;
        private PaperKind paperKind = PaperKind.Letter;

        public SizeU PaperSize
        {
            get { return this.paperSize; }
            set { this.paperSize = value; }
        }

        public MarginsU Margins
        {
            get { return this.margins; }
            set { this.margins = value; }
        }

        public bool Landscape
        {
            get { return this.landscape; }
            set { this.landscape = value; }
        }

        public PaperKind PaperKind
        {
            get { return this.paperKind; }
            set { this.paperKind = value; }
        }
    }
}

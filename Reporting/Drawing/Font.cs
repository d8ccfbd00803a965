/*
 * Font settings of a report style, defaulting to 10-point regular Arial, that convert to a GDI
 * font for drawing.
 */
using System.Drawing;

namespace Telerik.Reporting.Drawing
{
    public class Font
    {
        private string name = "Arial";
        private Unit size = new Unit(10, UnitType.Point);
        private FontStyle style = FontStyle.Regular;

        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        public Unit Size
        {
            get { return this.size; }
            set { this.size = value; }
        }

        public FontStyle Style
        {
            get { return this.style; }
            set { this.style = value; }
        }

        public bool Bold
        {
            // Tests one flag of the combined FontStyle, so Bold and Italic can both be true at
            // once.
            get { return 0 != (this.style & FontStyle.Bold); }
        }

        public bool Italic
        {
            get { return 0 != (this.style & FontStyle.Italic); }
        }

        public bool Underline
        {
            get { return 0 != (this.style & FontStyle.Underline); }
        }

        public bool Strikeout
        {
            get { return 0 != (this.style & FontStyle.Strikeout); }
        }

        internal Font Clone()
        {
            // A shallow copy is independent here: the name string is immutable and Unit and
            // FontStyle are value types.
            return (Font)this.MemberwiseClone();
        }

        public static explicit operator System.Drawing.Font(Font font)
        {
            // The size goes through FPixels with GraphicsUnit.Pixel, so the default 10pt becomes
            // about 13.33 pixels; each call makes a new GDI font that the caller has to dispose.
            return new System.Drawing.Font(font.Name, font.Size.FPixels, font.Style, GraphicsUnit.Pixel);
        }
    }
}

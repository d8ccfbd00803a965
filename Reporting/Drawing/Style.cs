/*
 * The visual settings of a report item: colours, alignment, padding, borders and font, with a
 * default set on each field. Padding, the three border objects and the font are reference members
 * behind get-only properties, so callers edit their members in place, and Clone copies each one so
 * a duplicated style can change without affecting its source.
 */
using System.Drawing;

namespace Telerik.Reporting.Drawing
{
    public class Padding
    {
        /// <summary>
        /// All four sides start at zero pixels.
        /// </summary>
        private Unit left = Unit.Zero;
        private Unit right = Unit.Zero;
        private Unit top = Unit.Zero;
        private Unit bottom = Unit.Zero;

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

        internal Padding Clone()
        {
            // The sides are Unit values, so this shallow copy shares nothing with the source.
            return (Padding)this.MemberwiseClone();
        }
    }

    /// <summary>
    /// The look of a report item. Every property is public, since the HTML output reads them
    /// through TypeDescriptor.
    /// </summary>
    public class Style
    {
        /// <summary>
        /// Defaults: transparent background, black text, left and top alignment.
        /// </summary>
        private Color backgroundColor = Color.Transparent;
        private Color color = Color.Black;
        private HorizontalAlign textAlign = HorizontalAlign.Left;
        private VerticalAlign verticalAlign = VerticalAlign.Top;
        private Padding padding = new Padding();
        private BorderStyle borderStyle = new BorderStyle();
        private BorderColor borderColor = new BorderColor();
        private BorderWidth borderWidth = new BorderWidth();
        private Font font = new Font();

        public Color BackgroundColor
        {
            get { return this.backgroundColor; }
            set { this.backgroundColor = value; }
        }

        public Color Color
        {
            get { return this.color; }
            set { this.color = value; }
        }

        public HorizontalAlign TextAlign
        {
            get { return this.textAlign; }
            set { this.textAlign = value; }
        }

        public VerticalAlign VerticalAlign
        {
            get { return this.verticalAlign; }
            set { this.verticalAlign = value; }
        }

        /// <summary>
        /// No setter: adjust the sides through the returned object, e.g. style.Padding.Left = new
        /// Unit(2, UnitType.Pixel).
        /// </summary>
        public Padding Padding
        {
            get { return this.padding; }
        }

        public BorderStyle BorderStyle
        {
            get { return this.borderStyle; }
        }

        public BorderColor BorderColor
        {
            get { return this.borderColor; }
        }

        public BorderWidth BorderWidth
        {
            get { return this.borderWidth; }
        }

        public Font Font
        {
            get { return this.font; }
        }

        internal Style Clone()
        {
            // MemberwiseClone copies the colour and alignment values but shares every reference
            // field, so the next lines replace each shared object with its own clone.
            Style clone = (Style)this.MemberwiseClone();
            clone.padding = this.padding.Clone();
            // BorderBase.Clone returns the non-generic base type, hence the casts back.
            clone.borderStyle = (BorderStyle)this.borderStyle.Clone();
            clone.borderColor = (BorderColor)this.borderColor.Clone();
            clone.borderWidth = (BorderWidth)this.borderWidth.Clone();
            clone.font = this.font.Clone();
            return clone;
        }
    }
}

/*
 * A length tagged with its unit, converted to pixels for drawing and layout arithmetic and printed
 * as CSS text for HTML output.
 */
using System;
using System.Globalization;

namespace Telerik.Reporting.Drawing
{
    public enum UnitType
    {
        Cm,
        Pixel,
        Point
    }

    /// <summary>
    /// A length with its unit. Pixels are at 96 per inch; ToString gives the CSS text.
    /// </summary>
    public struct Unit
    {
        public static readonly Unit Empty = new Unit();
        public static readonly Unit Zero = new Unit(0, UnitType.Pixel);

        private double value;
        private UnitType type;

        public Unit(double value, UnitType type)
        {
            this.value = value;
            this.type = type;
        }

        public float FPixels
        {
            get
            {
                // 2.54 cm gives 96 px and 72 pt gives 96 px; pixel values are returned unchanged.
                switch (this.type)
                {
                    case UnitType.Cm:
                        return (float)(this.value * 96 / 2.54);
                    case UnitType.Point:
                        return (float)(this.value * 96 / 72);
                }
                return (float)this.value;
            }
        }

        public int Pixels
        {
            // Math.Round rounds halves to even by default, so 2.5 gives 2 and 3.5 gives 4.
            get { return (int)Math.Round(this.FPixels); }
        }

        /// <summary>
        /// Units of the same type keep it; mixed types give pixels.
        /// </summary>
        public static Unit operator +(Unit a, Unit b)
        {
            if (a.type == b.type)
            {
                return new Unit(a.value + b.value, a.type);
            }
            // E.g. 10pt + 4px: 13.33 + 4 = 17.33 px.
            return new Unit(a.FPixels + b.FPixels, UnitType.Pixel);
        }

        public static Unit operator -(Unit a, Unit b)
        {
            // Negates b in its own unit and adds, so 3cm - 1cm stays in centimetres as 2cm.
            return a + new Unit(-b.value, b.type);
        }

        public override string ToString()
        {
            string suffix = (UnitType.Cm == this.type) ? "cm" : (UnitType.Point == this.type) ? "pt" : "px";
            // The invariant culture keeps a dot as the decimal separator, so 1.5 cm gives "1.5cm"
            // on any machine.
            return this.value.ToString(CultureInfo.InvariantCulture) + suffix;
        }
    }
}

/*
 * Per-side border settings that a Style owns: each subclass picks the value type and the starting
 * value, and Clone gives Style an independent copy when a style is duplicated.
 */
using System.Drawing;

namespace Telerik.Reporting.Drawing
{
    public abstract class BorderBase
    {
        /// <summary>
        /// Non-generic base so Style can clone any border kind through one method and cast the
        /// result back.
        /// </summary>
        internal abstract BorderBase Clone();
    }

    /// <summary>
    /// One value for each side; setting Default sets all four.
    /// </summary>
    public abstract class BorderBase<T> : BorderBase
    {
        private T defaultValue;
        private T left;
        private T top;
        private T right;
        private T bottom;

        /// <summary>
        /// Goes through the Default setter, so all four sides start equal to value.
        /// </summary>
        protected BorderBase(T value)
        {
            this.Default = value;
        }

        public T Default
        {
            get { return this.defaultValue; }
            // Sides set later keep their own values until Default is set again, which overwrites
            // every side.
            set { this.defaultValue = this.left = this.top = this.right = this.bottom = value; }
        }

        public T Left
        {
            get { return this.left; }
            set { this.left = value; }
        }

        public T Top
        {
            get { return this.top; }
            set { this.top = value; }
        }

        public T Right
        {
            get { return this.right; }
            set { this.right = value; }
        }

        public T Bottom
        {
            get { return this.bottom; }
            set { this.bottom = value; }
        }

        internal override BorderBase Clone()
        {
            // A shallow copy is enough for the three subclasses here, since LineType, Color and
            // Unit are value types.
            return (BorderBase)this.MemberwiseClone();
        }
    }

    public class BorderStyle : BorderBase<LineType>
    {
        public BorderStyle() : base(LineType.None) { }
    }

    public class BorderColor : BorderBase<Color>
    {
        public BorderColor() : base(Color.Black) { }
    }

    public class BorderWidth : BorderBase<Unit>
    {
        public BorderWidth() : base(new Unit(1, UnitType.Pixel)) { }
    }
}

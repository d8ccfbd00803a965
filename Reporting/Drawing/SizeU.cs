/*
 * Pairs of Unit lengths, width and height or x and y; as structs they are copied on each
 * assignment and each property read.
 */
namespace Telerik.Reporting.Drawing
{
    public struct SizeU
    {
        private Unit width;
        private Unit height;

        public SizeU(Unit width, Unit height)
        {
            this.width = width;
            this.height = height;
        }

        public Unit Width
        {
            get { return this.width; }
            // Changes only this copy; a SizeU obtained from a property getter cannot have Width
            // set in place.
            set { this.width = value; }
        }

        public Unit Height
        {
            get { return this.height; }
        }
    }

    public struct PointU
    {
        private Unit x;
        private Unit y;

        public PointU(Unit x, Unit y)
        {
            this.x = x;
            this.y = y;
        }

        public Unit X
        {
            get { return this.x; }
        }

        public Unit Y
        {
            get { return this.y; }
        }
    }
}

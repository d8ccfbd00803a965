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
            set { this.width = value; }
        }

        public Unit Height
        {
            get { return this.height; }
            set { this.height = value; }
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
            set { this.x = value; }
        }

        public Unit Y
        {
            get { return this.y; }
            set { this.y = value; }
        }
    }
}

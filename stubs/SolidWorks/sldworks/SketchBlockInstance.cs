// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>A block placed in the sketch of a view (or sheet): its insertion point and the width and height it reaches from there, in sketch units.</summary>
    public partial class SketchBlockInstance
    {
        private double[] position = new double[3];

        public View Owner { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }

        public MathPoint InstancePosition
        {
            get { return new MathPoint { ArrayData = position.Clone() }; }
            set { position = (double[])((double[])(object)value.ArrayData).Clone(); }
        }

        public bool Select(bool AppendFlag, object Data) { return Owner.Sheet.Document.Select(this, AppendFlag); }

        /// <summary>Whether the point of the sheet lies on the block.</summary>
        public bool Contains(double x, double y)
        {
            double[] a = Owner.ToSheet(position[0], position[1]);
            double s = Owner.ScaleDecimal;
            return x >= a[0] && x <= a[0] + Width * s && y >= a[1] && y <= a[1] + Height * s;
        }
    }
}

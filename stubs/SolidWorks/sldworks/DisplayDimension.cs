// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;

    /// <summary>A dimension shown on a drawing: its lines on the sheet (x1, y1, z1, x2, y2, z2).</summary>
    public partial class DisplayDimension
    {
        public List<double[]> Lines { get; } = new List<double[]>();

        public dynamic GetDisplayData()
        {
            DisplayData data = new DisplayData();
            data.Lines.AddRange(Lines);
            return data;
        }
    }
}

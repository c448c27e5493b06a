// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>The lines and texts an annotation or dimension is drawn with, on the sheet.</summary>
    public partial class DisplayData
    {
        /// <summary>x1, y1, z1, x2, y2, z2.</summary>
        public List<double[]> Lines { get; } = new List<double[]>();
        /// <summary>Bottom left x, y, width, height.</summary>
        public List<double[]> Texts { get; } = new List<double[]>();
        public double Angle { get; set; }

        public int GetLineCount() { return Lines.Count; }
        /// <summary>Colour, style, font, weight, start, end.</summary>
        public dynamic GetLineAtIndex3(int Index) { return new double[4].Concat(Lines[Index]).ToArray(); }
        public int GetTextCount() { return Texts.Count; }
        public double GetTextAngleAtIndex(int Index) { return Angle; }
        public dynamic GetTextPositionAtIndex(int Index) { return new[] { Texts[Index][0], Texts[Index][1], 0 }; }
        public double GetTextInBoxWidthAtIndex(int Index) { return Texts[Index][2]; }
        public double GetTextHeightAtIndex(int Index) { return Texts[Index][3]; }
    }
}

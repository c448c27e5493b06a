// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>Sketching in a document: lines and points go into the sketch of the drawing's active view, else of its sheet.</summary>
    public partial class SketchManager
    {
        public ModelDoc2 Document { get; set; }

        /// <summary>Entities go in as given, with no snapping (the stand-in has none either way).</summary>
        public bool AddToDB { get; set; }

        public dynamic CreateLine(double X1, double Y1, double Z1, double X2, double Y2, double Z2)
        {
            if (Document.SketchView == null) return null;
            double[] line = { X1, Y1, Z1, X2, Y2, Z2 };
            Document.SketchView.SketchLines.Add(line);
            return line;
        }

        public SketchPoint CreatePoint(double X, double Y, double Z)
        {
            if (Document.SketchView == null) return null;
            SketchPoint point = new SketchPoint { X = X, Y = Y, Z = Z };
            Document.SketchView.SketchPoints.Add(point);
            return point;
        }
    }
}

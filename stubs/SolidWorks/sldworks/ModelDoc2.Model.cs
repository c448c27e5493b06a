// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;
    using SolidWorks.Interop.cosworks;

    /// <summary>A part document read from a model data file (OpenDoc6): its path, model data, faces and selection.</summary>
    public partial class ModelDoc2
    {
        public string PathName { get; set; }
        public ModelFile Model { get; set; }
        public List<Face2> Faces { get; } = new List<Face2>();
        public List<object> Selected { get; } = new List<object>();
        public int FeatureManagerWidth { get; set; }

        public int SetFeatureManagerWidth(int Width)
        {
            FeatureManagerWidth = Width;
            return Width;
        }
    }
}

// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>A table on a drawing; its rows are the lines of its annotation.</summary>
    public partial class TableAnnotation
    {
        public Annotation Annotation { get; set; }

        public dynamic GetAnnotation() { return Annotation; }
    }
}

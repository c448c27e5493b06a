// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>A surface finish symbol on a drawing.</summary>
    public partial class SFSymbol
    {
        public Annotation Annotation { get; set; }

        public dynamic GetAnnotation() { return Annotation; }
    }
}

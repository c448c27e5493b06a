// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>A face of the part, named as in the model data file.</summary>
    public partial class Face2 : Entity
    {
        public string Name { get; set; }
    }
}

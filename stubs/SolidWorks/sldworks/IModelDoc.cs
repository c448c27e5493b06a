// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>The document interface under the name cDragSWXObject uses; ModelDoc2 implements it.</summary>
    public interface IModelDoc
    {
        dynamic SelectionManager { get; set; }
        void LBDownAt(int WParam, double X, double Y, double Z);
    }
}

// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>Point maker.</summary>
    public partial class MathUtility
    {
        public dynamic CreatePoint(object ArrayDataIn) { return new MathPoint { ArrayData = ((double[])ArrayDataIn).Clone() }; }
    }
}

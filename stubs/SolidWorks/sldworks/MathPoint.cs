// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>A point, x, y, z.</summary>
    public partial class MathPoint
    {
        public dynamic ArrayData { get; set; }

        public dynamic MultiplyTransform(object TransformObjIn) { return new MathPoint { ArrayData = ((MathTransform)TransformObjIn).Apply((double[])(object)ArrayData) }; }
    }
}

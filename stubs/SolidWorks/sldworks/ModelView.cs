// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>The window onto a document: Zoom pixels a meter, screen x to the right and y down from the top of a window WindowHeight pixels high.</summary>
    public partial class ModelView
    {
        private Mouse mouse;

        public double Zoom { get; set; } = 2000;
        public double WindowHeight { get; set; } = 800;

        /// <summary>Model (sheet) to screen.</summary>
        public MathTransform Transform
        {
            get { return new MathTransform { Rotation = new double[] { 1, 0, 0, 0, -1, 0, 0, 0, 1 }, Translation = new[] { 0, WindowHeight, 0 }, Scale = Zoom }; }
        }

        public Mouse GetMouse() { return mouse ?? (mouse = new Mouse()); }
    }
}

// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System;

    /// <summary>The mouse of a model view: its notifications (x, y in window pixels, WParam), and the user who raises them.</summary>
    public partial class Mouse
    {
        public event Func<int, int, int, int> MouseLBtnDownNotify;
        public event Func<int, int, int, int> MouseMoveNotify;
        public event Func<int, int, int, int> MouseLBtnUpNotify;

        public void LButtonDown(int x, int y) { if (MouseLBtnDownNotify != null) MouseLBtnDownNotify(x, y, 1); }
        public void Move(int x, int y) { if (MouseMoveNotify != null) MouseMoveNotify(x, y, 0); }
        public void LButtonUp(int x, int y) { if (MouseLBtnUpNotify != null) MouseLBtnUpNotify(x, y, 0); }
    }
}

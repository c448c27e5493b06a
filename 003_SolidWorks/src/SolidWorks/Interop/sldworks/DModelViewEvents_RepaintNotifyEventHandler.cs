/*
 * Declares the callback signature for a model view's repaint notification, which takes an integer
 * paint type and returns an int.
 */
namespace SolidWorks.Interop.sldworks
{
    using System.Runtime.InteropServices;

    [TypeIdentifier("83A33D31-27C5-11CE-BFD4-00400513BB57", "SolidWorks.Interop.sldworks.DModelViewEvents_RepaintNotifyEventHandler")]
    public delegate int DModelViewEvents_RepaintNotifyEventHandler(int paintType);
}

/*
 * Declares the callback signature for a model view's destroy notification, which takes an integer
 * destroy type and returns an int.
 */
namespace SolidWorks.Interop.sldworks
{
    using System.Runtime.InteropServices;

    [TypeIdentifier("83A33D31-27C5-11CE-BFD4-00400513BB57", "SolidWorks.Interop.sldworks.DModelViewEvents_DestroyNotify2EventHandler")]
    public delegate int DModelViewEvents_DestroyNotify2EventHandler(int DestroyType);
}

/*
 * Declares the parameterless callback signature for a part document's new-selection notification,
 * returning an int.
 */
namespace SolidWorks.Interop.sldworks
{
    using System.Runtime.InteropServices;

    [TypeIdentifier("83A33D31-27C5-11CE-BFD4-00400513BB57", "SolidWorks.Interop.sldworks.DPartDocEvents_NewSelectionNotifyEventHandler")]
    public delegate int DPartDocEvents_NewSelectionNotifyEventHandler();
}

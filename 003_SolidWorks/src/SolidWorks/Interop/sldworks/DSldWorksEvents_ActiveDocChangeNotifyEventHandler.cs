/*
 * Declares the parameterless callback signature for the application's active-document change
 * notification, returning an int.
 */
namespace SolidWorks.Interop.sldworks
{
    using System.Runtime.InteropServices;

    [TypeIdentifier("83A33D31-27C5-11CE-BFD4-00400513BB57", "SolidWorks.Interop.sldworks.DSldWorksEvents_ActiveDocChangeNotifyEventHandler")]
    public delegate int DSldWorksEvents_ActiveDocChangeNotifyEventHandler();
}

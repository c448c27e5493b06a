/*
 * Exposes a model view's GetNext, which returns an IDispatch object. This lets a caller continue
 * from a view obtained through IModelDoc2.GetFirstModelView.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("83A33D4C-27C5-11CE-BFD4-00400513BB57"), TypeIdentifier]
    public interface IModelView
    {
        [DispId(0x2d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNext();
    }
}

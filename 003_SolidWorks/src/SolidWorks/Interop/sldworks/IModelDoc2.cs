/*
 * Exposes a COM model document through its selection manager, its type code, redraw,
 * feature-manager width, clearing the selection, and stepping through views. Objects such as the
 * selection manager and the views come back as IDispatch and must be cast by the caller. A caller
 * reaches the views by starting from GetFirstModelView, and the view interface's own GetNext moves
 * on from there.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("B90793FB-EF3D-4B80-A5C4-99959CDB6CEB"), TypeIdentifier]
    public interface IModelDoc2
    {
        /// <summary>
        /// Marshalled as IDispatch in both directions, so the value is an object that has to be
        /// cast before use.
        /// </summary>
        [DispId(0x10001)]
        object SelectionManager { [return: MarshalAs(UnmanagedType.IDispatch)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x10001)] get; [param: In, MarshalAs(UnmanagedType.IDispatch)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x10001)] set; }

        /// <summary>
        /// This int-returning GetType is a COM member. A call through an IModelDoc2-typed reference
        /// binds to it, so it yields a document type code, not a System.Type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x10049)]
        int GetType();
        /// <summary>
        /// Takes no arguments and returns nothing, so it gives no result to check.
        /// </summary>
        [DispId(0x10149), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GraphicsRedraw2();
        /// <summary>
        /// Returns the first view as an IDispatch object for the caller to cast.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x100be)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetFirstModelView();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x100c1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetNext();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x100d1)]
        int GetFeatureManagerWidth();
        /// <summary>
        /// Takes the width as an int; the int it returns comes from the COM side.
        /// </summary>
        [DispId(0x100d2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int SetFeatureManagerWidth([In] int Width);
        /// <summary>
        /// The All flag is passed straight through as a bool.
        /// </summary>
        [DispId(0x101d7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ClearSelection2([In] bool All);
    }
}

/*
 * Exposes a COM property page. Group boxes and tabs are added to it by integer ID and caption, the
 * page is shown with Show2, and focus is moved to an item by ID with SetFocus. AddGroupBox returns
 * an untyped IDispatch object to cast, while AddTab returns a typed tab interface.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeIdentifier, Guid("B92E624A-0DC3-11D5-AF1E-00C04F603FAF")]
    public interface IPropertyManagerPage2
    {
        /// <summary>
        /// The result is marshalled as IDispatch, so it comes back as object and must be cast
        /// before controls can be added to it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20002)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object AddGroupBox([In] int ID, [In, MarshalAs(UnmanagedType.BStr)] string Caption, [In] int Options);
        [DispId(0x2000c), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        PropertyManagerPageTab AddTab([In] int ID, [In, MarshalAs(UnmanagedType.BStr)] string Caption, [In, MarshalAs(UnmanagedType.BStr)] string Bitmap, [In] int Options);
        /// <summary>
        /// Options is passed through as an int, and the int result comes from the COM side.
        /// </summary>
        [DispId(0x2000f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int Show2([In] int Options);
        /// <summary>
        /// Takes an int ID of the same kind given when a group box, tab or control was added.
        /// </summary>
        [DispId(0x20015), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool SetFocus([In] int ID);
    }
}

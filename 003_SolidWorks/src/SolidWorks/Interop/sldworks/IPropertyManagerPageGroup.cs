/*
 * Exposes a page group with Expanded and Checked bool states and two add-control calls. AddControl
 * and AddControl2 take identical parameters and each return an IDispatch object. The caller casts
 * that object to a specific control interface, such as the checkbox, combobox or label interfaces.
 * Every control added here gets an int ID of the same type that IPropertyManagerPage2.SetFocus
 * takes.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("2E23D2EE-0F57-11D5-AF1F-00C04F603FAF"), TypeIdentifier]
    public interface IPropertyManagerPageGroup
    {
        [DispId(0x20002)]
        bool Expanded { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20002)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20002)] set; }

        /// <summary>
        /// ControlType and LeftAlign are shorts and Options is an int, all passed through
        /// unchanged. The caller has to cast the returned object before using it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20003)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object AddControl([In] int ID, [In] short ControlType, [In, MarshalAs(UnmanagedType.BStr)] string Caption, [In] short LeftAlign, [In] int Options, [In, MarshalAs(UnmanagedType.BStr)] string Tip);
        /// <summary>
        /// Shares its DispId value with other interfaces' members but lives on a different
        /// interface, so the two do not clash.
        /// </summary>
        [DispId(0x20005)]
        bool Checked { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20005)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20005)] set; }
        /// <summary>
        /// Same signature as AddControl but a separate DispId, so the two reach different COM
        /// members.
        /// </summary>
        [DispId(0x20008), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object AddControl2([In] int ID, [In] short ControlType, [In, MarshalAs(UnmanagedType.BStr)] string Caption, [In] short LeftAlign, [In] int Options, [In, MarshalAs(UnmanagedType.BStr)] string Tip);
    }
}

/*
 * Exposes a label's caption text as a read-write property, marshalled as a BSTR both when read
 * from and when written to the COM object.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("EBBD7B58-170D-11D5-AF24-00C04F603FAF"), TypeIdentifier]
    public interface IPropertyManagerPageLabel
    {
        [DispId(0x30001)]
        string Caption { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x30001)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x30001)] set; }
    }
}

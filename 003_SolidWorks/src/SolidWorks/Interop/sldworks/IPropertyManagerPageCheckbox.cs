/*
 * Exposes a checkbox's checked state as a read-write bool property. The getter and the setter
 * share one DispId.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("EBBD7B5A-170D-11D5-AF24-00C04F603FAF"), TypeIdentifier]
    public interface IPropertyManagerPageCheckbox
    {
        [DispId(0x30001)]
        bool Checked { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x30001)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x30001)] set; }
    }
}

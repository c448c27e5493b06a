/*
 * Exposes the enabled state and layout values of a page control. Enabled is a bool, and Left, Top
 * and Width are 16-bit shorts read and written on the COM object. The DispIds are not in
 * declaration order, since Width's value lies between those of Left and Top. So each property's
 * DispId must stay with that property, whatever order the declarations are in.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("CED9CAF4-16FA-11D5-AF24-00C04F603FAF"), TypeIdentifier]
    public interface IPropertyManagerPageControl
    {
        [DispId(0x20002)]
        bool Enabled { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20002)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20002)] set; }

        /// <summary>
        /// short limits each coordinate to -32768..32767; larger values cannot be assigned without
        /// a cast that wraps.
        /// </summary>
        [DispId(0x20006)]
        short Left { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20006)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20006)] set; }

        [DispId(0x20008)]
        short Top { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20008)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20008)] set; }

        [DispId(0x20007)]
        short Width { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20007)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20007)] set; }
    }
}

/*
 * Exposes a combobox's item list and selection. AddItems takes all the texts as one VARIANT, Clear
 * empties the list, and CurrentSelection reads or sets the selected position as a 16-bit short.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeIdentifier, Guid("0BD2BA62-18C5-11D5-AF24-00C04F603FAF")]
    public interface IPropertyManagerPageCombobox
    {
        /// <summary>
        /// Texts is marshalled as a VARIANT, so a managed string[] passed as object becomes a
        /// SAFEARRAY of BSTRs on the COM side.
        /// </summary>
        [DispId(0x30001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AddItems([In, MarshalAs(UnmanagedType.Struct)] object Texts);
        [DispId(0x30003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Clear();

        /// <summary>
        /// Typed short, so only positions from -32768 to 32767 can be represented.
        /// </summary>
        [DispId(0x30004)]
        short CurrentSelection { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x30004)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x30004)] set; }
    }
}

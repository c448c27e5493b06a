/*
 * Exposes one call on a page bitmap button. It sets the button's image and its mask from two names
 * passed as BSTR strings, and returns a bool.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeIdentifier, Guid("E508CE7D-0439-4C3D-A61F-A7C9ECDC78BD")]
    public interface IPropertyManagerPageBitmapButton
    {
        [DispId(0x30006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool SetBitmapsByName2([In, MarshalAs(UnmanagedType.BStr)] string BitmapOrig, [In, MarshalAs(UnmanagedType.BStr)] string BitmapMaskOrig);
    }
}

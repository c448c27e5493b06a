/*
 * Exposes a COM command group covering its large and small icons, whether it has a menu or
 * toolbar, activation, and adding command items. Every member is implemented by the runtime
 * (InternalCall with the Runtime code type) and carries the DispId of the COM member it maps to.
 * Each member needs its DispId attribute kept when declarations are moved. Strings cross the
 * boundary as BSTRs, and the two icon-list properties cross as VARIANTs typed object. After items
 * are added with AddCommandItem2, the CommandID indexer reads an int for a given command index.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport with the Guid marks this as a COM interface implemented by the host object, not by
    /// managed code. TypeIdentifier lets the runtime treat it as equivalent to other local
    /// definitions carrying the same scope and identifier.
    /// </summary>
    [ComImport, Guid("FF545450-B559-400D-964C-A3811F209148"), TypeIdentifier]
    public interface ICommandGroup
    {
        /// <summary>
        /// Read-write string property; both the getter's return and the setter's parameter are
        /// marshalled as BSTR.
        /// </summary>
        [DispId(5)]
        string LargeMainIcon { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)] set; }

        [DispId(7)]
        string LargeIconList { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)] set; }

        /// <summary>
        /// Plain bool property; no MarshalAs is given, so the default COM bool marshalling applies
        /// in both directions.
        /// </summary>
        [DispId(14)]
        bool HasMenu { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(14)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(14)] set; }

        /// <summary>
        /// UnmanagedType.Struct marshals this as a VARIANT, which is why the managed type is
        /// object; the caller must know what the variant holds before casting it.
        /// </summary>
        [DispId(25)]
        object MainIconList { [return: MarshalAs(UnmanagedType.Struct)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(25)] get; [param: In, MarshalAs(UnmanagedType.Struct)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(25)] set; }

        [DispId(6)]
        string SmallMainIcon { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)] set; }

        [DispId(8)]
        string SmallIconList { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)] set; }

        /// <summary>
        /// Takes no arguments and reports success through its bool result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        bool Activate();
        /// <summary>
        /// The callback and enable method are passed as strings, not as managed delegates, so each
        /// one is handed to the COM side by name. Position, image index, user ID and the
        /// menu/toolbar option are plain ints passed in.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(18)]
        int AddCommandItem2([In, MarshalAs(UnmanagedType.BStr)] string Name, [In] int Position, [In, MarshalAs(UnmanagedType.BStr)] string HintString, [In, MarshalAs(UnmanagedType.BStr)] string ToolTip, [In] int ImageListIndex, [In, MarshalAs(UnmanagedType.BStr)] string CallbackFunction, [In, MarshalAs(UnmanagedType.BStr)] string EnableMethod, [In] int UserID, [In] int MenuTBOption);

        /// <summary>
        /// Read-only indexer; IndexerName makes its metadata name CommandID, so COM and reflection
        /// see a property called CommandID that takes one int index.
        /// </summary>
        [IndexerName("CommandID"), DispId(20)]
        int this[[In] int CommandIndex] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(20)] get; }
        [DispId(13)]
        bool HasToolbar { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)] set; }
        /// <summary>
        /// Also a VARIANT typed object, like MainIconList, so it needs the same casting care.
        /// </summary>
        [DispId(24)]
        object IconList { [return: MarshalAs(UnmanagedType.Struct)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(24)] get; [param: In, MarshalAs(UnmanagedType.Struct)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(24)] set; }
    }
}

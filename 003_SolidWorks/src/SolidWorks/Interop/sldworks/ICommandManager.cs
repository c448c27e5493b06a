/*
 * Exposes a COM command manager. It creates and removes command groups keyed by an integer user
 * ID, adds, looks up and removes command tabs by document type and tab name, and reads stored
 * group data. Group and tab objects come back as typed interfaces marshalled with
 * UnmanagedType.Interface. CreateCommandGroup2 reports an error code through a ref int alongside
 * the returned group.
 */
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("F61069CF-2E42-4AC4-A517-6A95B79E45EE"), TypeIdentifier]
    public interface ICommandManager
    {
        /// <summary>
        /// Removes a group by the same integer user ID that was passed to CreateCommandGroup2.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool RemoveCommandGroup([In] int UserID);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CommandTab GetCommandTab([In] int DocumentType, [In, MarshalAs(UnmanagedType.BStr)] string TabName);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CommandTab AddCommandTab([In] int DocumentType, [In, MarshalAs(UnmanagedType.BStr)] string TabName);
        /// <summary>
        /// Takes the tab object itself, such as one returned by GetCommandTab or AddCommandTab,
        /// rather than its name.
        /// </summary>
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool RemoveCommandTab([In, MarshalAs(UnmanagedType.Interface)] CommandTab TabToRemove);
        /// <summary>
        /// Errors is [In, Out] ref, so the caller passes an initialized variable and reads back
        /// whatever value the COM side writes. IgnorePreviousVersion is passed through as a bool.
        /// </summary>
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CommandGroup CreateCommandGroup2([In] int UserID, [In, MarshalAs(UnmanagedType.BStr)] string Title, [In, MarshalAs(UnmanagedType.BStr)] string ToolTip, [In, MarshalAs(UnmanagedType.BStr)] string Hint, [In] int Position, [In] bool IgnorePreviousVersion, [In, Out] ref int Errors);
        /// <summary>
        /// UserIDs is an out VARIANT, so the result arrives as an object the caller must cast,
        /// separately from the bool return value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x15)]
        bool GetGroupDataFromRegistry([In] int UserGroupId, [MarshalAs(UnmanagedType.Struct)] out object UserIDs);
    }
}

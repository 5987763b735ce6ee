/*
 * Declares managed views of three native COM interfaces used for hosting an embedded OLE object,
 * so the runtime can call an existing native object through its vtable. Each interface binds to a
 * native object by its Guid and an IUnknown-based layout. Each method maps to one vtable slot in
 * declaration order, so members must not be reordered, removed or inserted in the middle. Every
 * method except GetClipboardData uses PreserveSig and returns the raw HRESULT as an int, which the
 * caller must test (zero or positive is success, negative is failure).
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace BranoMex.Hydra
{
    /// <summary>
    /// Because this interface is IUnknown-based, the runtime places GetWindow directly after the
    /// three IUnknown slots, and each later member takes the next slot.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("00000115-0000-0000-C000-000000000046")]
    [ComImport]
    internal interface IOleInPlaceUIWindow
    {
        /// <summary>
        /// The native side writes the window handle into pHWnd, so callers pass a local IntPtr and
        /// read it only after a success HRESULT.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int GetWindow([In][Out] ref IntPtr pHWnd);
        /// <summary>
        /// fEnterMode is marshalled as a four-byte Win32 BOOL rather than a one-byte value.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int ContextSensitiveHelp([In][MarshalAs(UnmanagedType.Bool)] bool fEnterMode);
        /// <summary>
        /// GetBorder fills the caller's rectangle in place, which is why the struct is passed by
        /// ref with both In and Out.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]        
        [return: MarshalAs(UnmanagedType.I4)]
        int GetBorder([In][Out][MarshalAs(UnmanagedType.Struct)] ref tagRECT lprectBorder);
        /// <summary>
        /// The native method takes a pointer to the widths, so the struct goes by ref; it is marked
        /// In only, which means the call is not expected to hand changes back. SetBorderSpace below
        /// follows the same pattern.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int RequestBorderSpace([In][MarshalAs(UnmanagedType.Struct)] ref tagRECT pborderwidths);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int SetBorderSpace([In][MarshalAs(UnmanagedType.Struct)] ref tagRECT pborderwidths);
        /// <summary>
        /// The object is passed as an interface pointer, so the native side receives the pointer
        /// itself. Callers must keep that shape.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int SetActiveObject(
            [In][MarshalAs(UnmanagedType.Interface)] IOleInPlaceActiveObject pActiveObject,
            [In][MarshalAs(UnmanagedType.LPWStr)] string pszObjName);
    }

    /// <summary>
    /// Members are listed in vtable order, with IUnknown's three slots implied before
    /// SetClientSite.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("00000112-0000-0000-C000-000000000046")]
    [ComImport]
    internal interface IOleObject
    {
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int SetClientSite(
            [In][MarshalAs(UnmanagedType.Interface)] IOleClientSite pClientSite);
        /// <summary>
        /// The site comes back through an out interface pointer, which the runtime wraps in a
        /// managed reference.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int GetClientSite(
            [MarshalAs(UnmanagedType.Interface)] out IOleClientSite site);
        /// <summary>
        /// Both names are marshalled as null-terminated UTF-16 strings that exist only for the
        /// duration of the call.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int SetHostNames(
            [In][MarshalAs(UnmanagedType.LPWStr)] string szContainerApp,
            [In][MarshalAs(UnmanagedType.LPWStr)] string szContainerObj);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int Close(
            [In][MarshalAs(UnmanagedType.U4)] uint dwSaveOption);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int SetMoniker(
            [In][MarshalAs(UnmanagedType.U4)] int dwWhichMoniker,
            [In][MarshalAs(UnmanagedType.Interface)] IMoniker pmk);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int GetMoniker(
            [In][MarshalAs(UnmanagedType.U4)] uint dwAssign,
            [In][MarshalAs(UnmanagedType.U4)] uint dwWhichMoniker,
            [MarshalAs(UnmanagedType.Interface)] out IMoniker moniker);
        /// <summary>
        /// fCreation is marshalled as a four-byte Win32 BOOL, matching ContextSensitiveHelp.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int InitFromData(
            [In][MarshalAs(UnmanagedType.Interface)] IDataObject pDataObject,
            [In][MarshalAs(UnmanagedType.Bool)] bool fCreation,
            [In][MarshalAs(UnmanagedType.U4)] uint dwReserved);
        /// <summary>
        /// Without PreserveSig, the runtime turns a failing HRESULT from this call into an
        /// exception, and the void return hides the code, so callers wrap it in exception handling
        /// rather than checking a result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetClipboardData(
            [In][MarshalAs(UnmanagedType.U4)] uint dwReserved,
            [MarshalAs(UnmanagedType.Interface)] out IDataObject data);
        /// <summary>
        /// lpmsg and hwndParent are raw handles passed through unchanged. lprcPosRect goes by ref
        /// because the native method takes a pointer to the caller's rectangle.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int DoVerb(
            [In][MarshalAs(UnmanagedType.I4)] int iVerb,
            [In] IntPtr lpmsg,
            [In][MarshalAs(UnmanagedType.Interface)] IOleClientSite pActiveSite,
            [In][MarshalAs(UnmanagedType.I4)] int lindex,
            [In] IntPtr hwndParent,
            [In][MarshalAs(UnmanagedType.Struct)] ref tagRECT lprcPosRect);
        /// <summary>
        /// The enumerator comes back as an untyped object, so callers cast it to the enumeration
        /// interface they expect.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int EnumVerbs(
            [MarshalAs(UnmanagedType.Interface)] out object e);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int OleUpdate();
        /// <summary>
        /// IsUpToDate reports its answer only through the HRESULT. The caller therefore compares
        /// against S_OK (zero) instead of only testing for a negative failure code.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int IsUpToDate();
        /// <summary>
        /// The class ID is written into the caller's Guid in place, hence ref with In and Out.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int GetUserClassID(
            [In][Out] ref Guid pClsid);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int GetUserType(
            [In][MarshalAs(UnmanagedType.U4)] uint dwFormOfType,
            [MarshalAs(UnmanagedType.LPWStr)] out string userType);
        /// <summary>
        /// SetExtent only reads the size, while GetExtent below writes into the caller's struct,
        /// which is why only GetExtent adds Out.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int SetExtent(
            [In][MarshalAs(UnmanagedType.U4)] uint dwDrawAspect,
            [In][MarshalAs(UnmanagedType.Struct)] ref tagSIZE pSizel);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int GetExtent(
            [In][MarshalAs(UnmanagedType.U4)] uint dwDrawAspect,
            [In][Out][MarshalAs(UnmanagedType.Struct)] ref tagSIZE pSizel);
        /// <summary>
        /// Advise hands back the connection cookie as an int, while Unadvise takes that same value
        /// as a uint. The caller converts it unchanged; for example, a cookie of 5 is passed back
        /// as 5u.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int Advise(
            [In][MarshalAs(UnmanagedType.Interface)] IAdviseSink pAdvSink,
            out int cookie);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int Unadvise(
            [In][MarshalAs(UnmanagedType.U4)] uint dwConnection);
        /// <summary>
        /// This output carries no MarshalAs attribute, so the default interface marshalling for
        /// IEnumSTATDATA applies.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int EnumAdvise(
            out IEnumSTATDATA e);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int GetMiscStatus(
            [In][MarshalAs(UnmanagedType.U4)] uint dwAspect,
            out int misc);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int SetColorScheme(
            [In][MarshalAs(UnmanagedType.Struct)] ref object pLogpal);
    }

    /// <summary>
    /// Within this namespace, an unqualified IServiceProvider refers to this COM declaration and
    /// not System.IServiceProvider, because types in the enclosing namespace take precedence over
    /// using imports.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("6d5140c1-7436-11ce-8034-00aa006009fa")]
    [ComImport]
    internal interface IServiceProvider
    {
        /// <summary>
        /// The requested object comes back as a raw IntPtr rather than a wrapped interface, so the
        /// caller decides how to convert it, for example with Marshal.GetObjectForIUnknown. Under
        /// COM rules, a non-zero pointer holds a reference that the caller must release.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.I4)]
        int QueryService(
            [In] ref Guid guidService,
            [In] ref Guid riid,
            out IntPtr IppvObject);
    }
}

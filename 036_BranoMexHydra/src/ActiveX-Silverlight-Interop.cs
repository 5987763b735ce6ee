/*
 * Declares managed views of a plug-in control's scripting interfaces and a download callback, so
 * the host can drive a loaded control through COM. IXcpControl and IXcpControl2 have no
 * InterfaceType attribute and therefore use the runtime's default dual layout, binding calls by
 * vtable slot in declaration order after the IDispatch slots. Each property appears as a get_ and
 * set_ method pair sharing one DispId. IXcpControl2 repeats every IXcpControl member in the same
 * order before adding its own, and IXcpControlDownloadCallback is an IUnknown-based callback that
 * receives a download result.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Runtime.InteropServices.ComTypes;

namespace BranoMex.Hydra
{
    /// <summary>
    /// The Guid must match the interface ID the native control answers in QueryInterface.
    /// TypeLibType and TypeLibFunc are metadata attributes and do not change how calls are
    /// marshalled.
    /// </summary>
    [Guid("1FB839CC-116C-4C9B-AE8E-3DBB6496E326")]
    [TypeLibType(4288)]
    [ComImport]
    internal interface IXcpControl
    {
        /// <summary>
        /// get_Soruce and set_Source share DispId 32, so late-bound callers see them as one
        /// property's getter and setter even though the method names differ.
        /// </summary>
        [DispId(32)]
        [TypeLibFunc(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Soruce();
        [TypeLibFunc(12)]
        [DispId(32)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_Source([In][MarshalAs(UnmanagedType.BStr)] string Value);
        /// <summary>
        /// With no MarshalAs, the bool return uses the default mapping for COM interface methods,
        /// which is VARIANT_BOOL.
        /// </summary>
        [DispId(46)]
        [TypeLibFunc(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool get_IsLoaded();
        /// <summary>
        /// Content and Settings come back as IDispatch objects, so their members are reached
        /// late-bound, for example through dynamic or reflection.
        /// </summary>
        [DispId(49)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_Content();
        [TypeLibFunc(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(50)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_Settings();
        /// <summary>
        /// OnLoad and OnError are VARIANT-valued: MarshalAs Struct on an object maps it to a
        /// VARIANT, so a handler object is stored and returned in that form.
        /// </summary>
        [DispId(44)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_OnLoad();
        [DispId(44)]
        [TypeLibFunc(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_OnLoad([In][MarshalAs(UnmanagedType.Struct)] object Value);
        [DispId(38)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_OnError();
        [TypeLibFunc(12)]
        [DispId(38)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_OnError([In][MarshalAs(UnmanagedType.Struct)] object Value);
        /// <summary>
        /// CreateObject and IsVersionSupported have no TypeLibFunc attribute and no shared DispId,
        /// so they are ordinary methods rather than property accessors.
        /// </summary>
        [DispId(1610743817)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        IXcpObject CreateObject([In][MarshalAs(UnmanagedType.BStr)] string id);
        /// <summary>
        /// The version string is passed as a BSTR, and the bool answer is mapped the same way as
        /// get_IsLoaded.
        /// </summary>
        [DispId(1610743818)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsVersionSupported([In][MarshalAs(UnmanagedType.BStr)] string v);
        [DispId(51)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_InitParams();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [DispId(51)]
        void set_InitParams([In][MarshalAs(UnmanagedType.BStr)] string Value);
    }

    /// <summary>
    /// IXcpControl2 does not inherit IXcpControl because COM interop interfaces do not merge
    /// inherited vtable slots. Instead, it repeats the earlier members in identical order so that
    /// its new members land in the slots after them.
    /// </summary>
    [Guid("1C3294F9-891F-49B1-BBAE-492A68BA10CC")]
    [TypeLibType(4288)]
    [ComImport]
    internal interface IXcpControl2 
    {
        /// <summary>
        /// From here through set_InitParams the members mirror IXcpControl one for one. Reordering
        /// any of them shifts every later slot, including LoadRuntime and the download handlers.
        /// </summary>
        [DispId(32)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Soruce();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [DispId(32)]
        void set_Source([In][MarshalAs(UnmanagedType.BStr)] string Value);
        [DispId(46)]
        [TypeLibFunc(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool get_IsLoaded();
        [DispId(49)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_Content();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(50)]
        [TypeLibFunc(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_Settings();
        [TypeLibFunc(12)]
        [DispId(44)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_OnLoad();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [DispId(44)]
        void set_OnLoad([In][MarshalAs(UnmanagedType.Struct)] object Value);
        [DispId(38)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_OnError();
        [TypeLibFunc(12)]
        [DispId(38)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_OnError([In][MarshalAs(UnmanagedType.Struct)] object Value);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743817)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXcpObject CreateObject([In][MarshalAs(UnmanagedType.BStr)] string id);
        [DispId(1610743818)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsVersionSupported([In][MarshalAs(UnmanagedType.BStr)] string v);
        [DispId(51)]
        [TypeLibFunc(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_InitParams();
        [TypeLibFunc(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(51)]
        void set_InitParams([In][MarshalAs(UnmanagedType.BStr)] string Value);
        /// <summary>
        /// LoadRuntime is the first member beyond the mirrored IXcpControl set, and so the first
        /// slot that exists only on this interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809344)]
        void LoadRuntime();
        /// <summary>
        /// Each download event property is a getter and setter pair under one DispId, holding a
        /// VARIANT handler in the same way as OnLoad.
        /// </summary>
        [TypeLibFunc(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(57)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_OnSourceDownloadComplete();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [DispId(57)]
        void set_OnSourceDownloadComplete([In][MarshalAs(UnmanagedType.Struct)] object Value);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(12)]
        [DispId(56)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_OnSourceDownloadProgressChanged();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(56)]
        [TypeLibFunc(12)]
        void set_OnSourceDownloadProgressChanged([In][MarshalAs(UnmanagedType.Struct)] object Value);
    }


    /// <summary>
    /// Being IUnknown-based, this interface has no IDispatch slots, unlike the two control
    /// interfaces, so OnUrlDownloaded is the first method after the three IUnknown slots.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("2E340632-5D5A-427b-AC31-303F6E32B9E8")]
    [ComImport]
    public interface IXcpControlDownloadCallback
    {
        /// <summary>
        /// hr carries the HRESULT of the download, with a negative value meaning failure, so an
        /// implementation tests it before reading pStream. pStream arrives as a COM stream wrapped
        /// for managed use.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OnUrlDownloaded(
            [In] int hr,
            [In][MarshalAs(UnmanagedType.Interface)] IStream pStream);
    }
}

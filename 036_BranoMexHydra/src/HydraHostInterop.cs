using System;
using System.Runtime.InteropServices;
#pragma warning disable 1591
namespace BranoMex.Hydra
{
    /// <summary>
    /// Field order and 32-bit widths must match the Win32 RECT layout, since the struct is passed
    /// by layout rather than by name.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct tagRECT
    {
        /// LONG->int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int Left;

        /// LONG->int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int Top;

        /// LONG->int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int Right;

        /// LONG->int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int Bottom;
    }

    /// <summary>
    /// Two 32-bit fields in this order, matching the Win32 SIZE layout.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct tagSIZE
    {
        /// LONG->int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int cx;

        /// LONG->int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int cy;
    }

    /// <summary>
    /// The Win32 POINT member is flattened into pt_x and pt_y so the struct stays blittable; the
    /// order must stay hwnd, message, wParam, lParam, time, then the point.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct tagMSG
    {
        /// HWND->HWND__*
        public System.IntPtr hwnd;

        /// UINT->unsigned int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int message;

        /// WPARAM->UINT_PTR->unsigned int
        public System.IntPtr wParam;

        /// LPARAM->LONG_PTR->int
        public System.IntPtr lParam;

        /// DWORD->unsigned int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int time;

        /// int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int pt_x;
            
        /// int
        [MarshalAsAttribute(UnmanagedType.I4)]
        public int pt_y;
    }

    /// <summary>
    /// cb must be set to the marshaled size of this struct before it is handed to OLE. fMDIApp is
    /// marshaled as a 4-byte BOOL, not a 1-byte bool.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct tagOIFI
    {
        /// UINT->unsigned int
        [MarshalAsAttribute(UnmanagedType.U4)]
        public uint cb;

        /// BOOL->int
        [MarshalAsAttribute(UnmanagedType.Bool)]
        public bool fMDIApp;

        /// HWND->HWND__*
        public System.IntPtr hwndFrame;

        /// HACCEL->HACCEL__*
        public System.IntPtr hAccel;

        /// UINT->unsigned int
        [MarshalAsAttribute(UnmanagedType.U4)]
        public uint cAccelEntries;
    }

    /// <summary>
    /// Values are single bits so they can be combined with bitwise OR.
    /// </summary>
    internal enum tagOLECONTF
    {

        /// OLECONTF_EMBEDDINGS -> 1
        OLECONTF_EMBEDDINGS = 1,

        /// OLECONTF_LINKS -> 2
        OLECONTF_LINKS = 2,

        /// OLECONTF_OTHERS -> 4
        OLECONTF_OTHERS = 4,

        /// OLECONTF_ONLYUSER -> 8
        OLECONTF_ONLYUSER = 8,

        /// OLECONTF_ONLYIFRUNNING -> 16
        OLECONTF_ONLYIFRUNNING = 16,
    }

	/// <summary>
	/// Same layout as tagMSG, without explicit marshaling attributes. The sequential field order is
	/// what makes the two interchangeable.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	[System.Serializable()]
	internal struct MSG
	{
		public IntPtr hwnd;
		public int message;
		public IntPtr wParam;
		public IntPtr lParam;
		public int time;
		public int pt_x;
		public int pt_y;
	}

	/// <summary>
	/// Bit flags combined with OR. 0x4 and 0x400 are left unassigned, so new members must not take
	/// those values.
	/// </summary>
	internal enum XcpHostOptions
	{
		/// <summary>
		///     Use default Host options
		/// </summary>
		None = 0x0,

		/// <summary>
		///     Disables any animation for the initial frame of a content.
		///     This option may help in scenarios where there is a need for
		///     the plugin to be up and running in order to make modifications
		///     to its appearance. </summary>
		FreezeOnInitialFrame = 0x1,

		/// <summary>
		///     Disables the plugin from switching to fullscreen mode.
		/// </summary>
		DisableFullScreen = 0x2,

		// 0x4 reserved

		/// <summary>
		///     Disables the plugin from performing any managed execution.
		/// </summary>
		DisableManagedExecution = 0x8,

		/// <summary>
		///     Enables the plugin to perform cross domain content downloads
		///     using HTTP GET.
		/// </summary>
		EnableCrossDomainDownloads = 0x10,

		/// <summary>
		///     Creates a separate AppDomain for each loaded content. This
		///     disables any code or object sharing amongst any of the hosted
		///     plugins.
		/// </summary>
		UseCustomAppDomain = 0x20,

		/// <summary>
		///     Disables the plugin from accessing any Silverlight networking
		///     directly.
		/// </summary>
		DisableNetworking = 0x40,

		/// <summary>
		///     Disables the plugin from performing any JavaScript callouts.
		/// </summary>
		DisableScriptCallouts = 0x80,

		/// <summary>
		///     Enables access to DOM for Managed code from Silverlight.
		/// </summary>
		EnableHtmlDomAccess = 0x100,

		/// <summary>
		///     Enables access to ScriptableObject for JavaScript code from
		///     Silverlight.
		/// </summary>
		EnableScriptableObjectAccess = 0x200,

		// 0x400 reserved

		/// <summary>
		///     Enable sharing of assemblies loaded in different AppDomains.
		/// </summary>
		EnableAssemblySharing = 0x800,

		/// <summary>
		///     Indicates that the Silverlight GetComAutomationObject method
		///     will be hooked with a call to the Silverlight
		///     host GetComAutomationObject method.
		/// </summary>
		HookGetComAutomationObject = 0x1000,

		/// <summary>
		///     Indicates that the sandbox is allowed to perform trusted
		///     operations, including access to the Automation Model.
		/// </summary>
		EnableElevatedPermissions = 0x2000,

		/// <summary>
		///     Indicates that the windowless plugin should enable
		///     accessibility
		/// </summary>
		EnableWindowlessAccessibility = 0x4000,

		/// <summary>
		///     Enables synchronous downloads of application resources.  When
		///     this option is enabled, resource downloads from the OpenStream
		///     methods will download the full result (buffered) before
		///     returning.  The returned stream is therefore always
		///     synchronous.
		/// </summary>
		EnableUnbufferedDownloadStreams = 0x8000
	}

	/// <summary>
	/// The OLEIVERB values are negative, as OLE defines them; OLECLOSE_NOSAVE comes from a
	/// different OLE set and only shares the enum here.
	/// </summary>
	internal enum OLEDOVERB
	{
		OLEIVERB_PRIMARY = 0,
		OLECLOSE_NOSAVE = 1,
		OLEIVERB_HIDE = -3,
		OLEIVERB_INPLACEACTIVATE = -5,
		OLEIVERB_OPEN = -2,
		OLEIVERB_PROPERTIES = -7,
		OLEIVERB_SHOW = -1,
		OLEIVERB_UIACTIVATE = -4,
		OLEIVERB_DISCARDUNDOSTATE = -6,
	}

	/// <summary>
	///     Gets a Com Automation object; either from an existing instance
	///     within the automation model, or by creating a new instance.
	/// </summary>
	public enum XcpHostGetComAutomationFlag
	{
		/// <summary>
		///     Retrieve an existing object within the COM automation model
		///     and if no object exists return null.
		/// </summary>
		Get = 1,

		/// <summary>
		///     Retrieve the specified COM automation object or creates the
		///     object if it doesn’t exist in Silverlight's current
		///     automation context. With this flag the connection is
		///     available within all contexts.
		/// </summary>
		Create = 2
	}

	/// <summary>
	/// The Guid and member order make up the COM vtable contract. Reordering methods or changing
	/// the Guid breaks callers compiled against this interface.
	/// </summary>
	[ComVisible(true)]
	[Guid("9fb2ce5f-06ff-4058-befa-ddfab596b3d5")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IXcpControlHost3
	{
		/// <summary>
		/// PreserveSig returns the HRESULT as int instead of throwing, so callers must check the
		/// result themselves.
		/// </summary>
		[PreserveSig]
		int GetDefaultThemeXaml([MarshalAs(UnmanagedType.BStr)] string AssemblyName, [MarshalAs(UnmanagedType.BStr)] ref string Xaml);

		[PreserveSig]
		int GetDefaultPortableUserInterfaceFontInfo([MarshalAs(UnmanagedType.BStr)] ref string Xaml);

		/// <summary>
		/// dwFlags is marshaled as an unsigned 32-bit value, so the enum values must fit in a
		/// DWORD.
		/// </summary>
		[PreserveSig]
		int GetComAutomationObject([MarshalAs(UnmanagedType.BStr)] string ProgId, [MarshalAs(UnmanagedType.U4)] XcpHostGetComAutomationFlag dwFlags, [MarshalAs(UnmanagedType.Interface)]out object ppDisp);
	}
}
#pragma warning restore 1591

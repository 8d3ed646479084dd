/*
 * Declares CVEACClass, a managed wrapper for a COM control whose members have no managed bodies:
 * each extern member is routed by the runtime to the COM object behind the instance, matched by
 * its dispatch ID. The members are an about box and a refresh, a short Circleoffset property, and
 * methods named for preview, capture to a file path, audio input, video codec and format choice,
 * line-in muting, a TV tuner channel and several property dialogs. Strings cross the boundary as
 * BSTRs. Events come through _DCVEACEvents, whose connection-point provider is
 * _DCVEACEvents_EventProvider.
 */
namespace CVEACLib
{
    
    
    /// <summary>
    /// ComImport makes new CVEACClass() create the COM object registered under the GUID below and
    /// wrap it, which gives the extern members something to call; if no class is registered under
    /// that GUID, creation throws. The ComSourceInterfaces string is a list of event interface
    /// names, each ended by a null character, with one more null closing the list, so renaming the
    /// events interface means editing this string as well. ClassInterfaceType.None means no class
    /// interface is generated for COM callers, who reach the class only through the interfaces it
    /// implements.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.ComSourceInterfacesAttribute("CVEACLib._DCVEACEvents\0\0")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(34)))]
    [System.Runtime.InteropServices.GuidAttribute("AD0082F8-43AB-4E40-970E-B0AE9541784A")]
    public class CVEACClass : _DCVEAC, CVEAC, _DCVEACEvents_Event
    {
        
        /// <summary>
        /// PreserveSig tells the runtime to use the signature exactly as written, instead of the
        /// usual rewrite that turns a hidden HRESULT return into a thrown exception; removing it
        /// changes how the result of the native call is interpreted. InternalCall marks the body as
        /// supplied by the runtime, which forwards the call to the COM object. DispId -552 is the
        /// standard OLE about-box dispatch ID, so a host that asks a control for its about box by
        /// that ID reaches this member.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-552)]
        public virtual extern void AboutBox();
        
        /// <summary>
        /// Refresh uses -550, the standard OLE refresh dispatch ID, so generic container code that
        /// refreshes a control by that ID lands here. Like every member of this class it is virtual
        /// extern: there is no managed code to step into. A subclass that overrides it replaces the
        /// COM call rather than adding to it, unless the override calls the base member.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-550)]
        public virtual extern void Refresh();
        
        /// <summary>
        /// BOOL StartPreview()
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern short Circleoffset
        {
            // Circleoffset carries one dispatch ID, 2, on the property itself, and the getter and
            // setter share it. The value is a 16-bit short, so it ranges from -32768 to 32767, and
            // a wider integer must be cast by the caller. The getter returns whatever the COM
            // object reports at that moment. Nothing is cached on the managed side, so two reads
            // may differ if the control changes the value between them.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // Unlike the methods, neither accessor carries PreserveSig, so the standard COM
            // interop rewrite applies: a failing HRESULT from the control surfaces as an exception
            // from the property access. The setter does no range check or validation of its own.
            // Any value that fits in a short is handed to the control, and whether it is accepted
            // is up to the COM object.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// From here on every member follows one pattern: an extern method with PreserveSig and
        /// InternalCall, a dispatch ID that must match the control's type library, and a bool,
        /// string or no result. A string argument marked BStr is copied into a BSTR for the call
        /// and freed afterwards, and a null string is passed as a null BSTR. A BStr result is
        /// copied into a managed string and the native BSTR is released, so callers own no native
        /// memory. Put_TVChannel takes a uint, so a negative channel needs an explicit cast.
        /// Changing a DispId sends calls to a different member of the control.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern bool StartPreview();
        
        /// <summary>
        /// BOOL StopPreview()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern bool StopPreview();
        
        /// <summary>
        /// BSTR GetCaptureInfo(BOOL fAllStats)
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetCaptureInfo(bool fAllStats);
        
        /// <summary>
        /// BOOL StartCapture(BSTR filePath)
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        public virtual extern bool StartCapture([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string filePath);
        
        /// <summary>
        /// BSTR StopCapture()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string StopCapture();
        
        /// <summary>
        /// BOOL SetupCaptureDevice()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        public virtual extern bool SetupCaptureDevice();
        
        /// <summary>
        /// BOOL IsCaptureStarted()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        public virtual extern bool IsCaptureStarted();
        
        /// <summary>
        /// BOOL AppInit()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        public virtual extern bool AppInit();
        
        /// <summary>
        /// HRESULT AppClose()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(22)]
        public virtual extern void AppClose();
        
        /// <summary>
        /// BSTR GetAudioInput()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetAudioInput();

        /// <summary>
        /// BOOL EnableAudioInput([in] BSTR aName)
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        public virtual extern bool EnableAudioInput([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string aName);

        /// <summary>
        /// BSTR GetVideoCodec()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(25)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetVideoCodec();

        /// <summary>
        /// BOOL EnableVideoCodec([in] BSTR VCodecName)
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(26)]
        public virtual extern bool EnableVideoCodec([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string VCodecName);

        /// <summary>
        /// BSTR GetVideoFormat()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(27)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetVideoFormat();

        /// <summary>
        /// BOOL EnableVideoFormat([in] BSTR videoFormat)
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(28)]
        public virtual extern bool EnableVideoFormat([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string videoFormat);

        /// <summary>
        /// BOOL MuteLineIn()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(30)]
        public virtual extern bool MuteLineIn();
        /// <summary>
        /// BOOL UnMuteLineIn()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(31)]
        public virtual extern bool UnMuteLineIn();

        /// <summary>
        /// BOOL DisplayVideoCodecConfProp()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(32)]
        public virtual extern bool DisplayVideoCodecConfProp();

        /// <summary>
        /// BOOL ShowTVTunerProperty()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(33)]
        public virtual extern bool ShowTVTunerProperty();

        /// <summary>
        /// BOOL SwitchCaptureMode([in] LONG captureIndex)
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(34)]
        public virtual extern bool SwitchCaptureMode(int captureIndex);
        /// <summary>
        /// HRESULT CloseCOMLib()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(35)]
        public virtual extern void CloseCOMLib();

        /// <summary>
        /// BOOL IsCOMLibBuilt()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(36)]
        public virtual extern bool IsCOMLibBuilt();

        /// <summary>
        /// BOOL Put_TVChannel([In] ULONG chnnelNumber)
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(37)]
        public virtual extern bool Put_TVChannel(uint chnnelNumber);

        /// <summary>
        /// BOOL DisplayWMProfileProp()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(38)]
        public virtual extern bool DisplayWMProfileProp();

        /// <summary>
        /// BOOL ShowSyncProp()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(39)]
        public virtual extern bool ShowSyncProp();

        /// <summary>
        /// BOOL MonitorCapturingState()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(40)]
        public virtual extern bool MonitorCapturingState();

        /// <summary>
        /// HRESULT SetErrorCode()
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(41)]
        public virtual extern void SetErrorCode();
    }
}

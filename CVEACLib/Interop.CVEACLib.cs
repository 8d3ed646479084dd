/*
 * Declares the dispinterface through which managed code drives the capture control, and CVEACClass
 * implements it under the same DispIds. It covers starting and stopping preview and capture,
 * device setup, choosing the audio input, video codec and video format by name, line-in muting,
 * property dialogs, TV channel selection, and initialization and close calls. Most members report
 * success as a bool and a few return strings or nothing.
 */
namespace CVEACLib
{
    
    
    /// <summary>
    /// This is the control's dispinterface. InterfaceType 2 is InterfaceIsIDispatch, and
    /// TypeLibType 4096 is FDispatchable. Calls go through IDispatch::Invoke by DispId, never by
    /// vtable slot. Member order therefore carries no meaning, but every DispId must match the one
    /// on CVEACClass and in the control's type library.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.GuidAttribute("1399F990-829D-4A0E-AC53-ED6678EE1D3B")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4096)))]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(((short)(2)))]
    public interface _DCVEAC
    {
        
        /// <summary>
        /// Stock DispId -552, DISPID_ABOUTBOX.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-552)]
        void AboutBox();
        
        /// <summary>
        /// Stock DispId -550, DISPID_REFRESH.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-550)]
        void Refresh();
        
        /// <summary>
        /// The getter and setter share DispId 2, and IDispatch tells them apart by the property-get
        /// or property-put invoke flag, so changing this id moves both accessors at once. The value
        /// is a 16-bit signed short, ranging from -32768 to 32767, so wider values must be narrowed
        /// before assignment.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        short Circleoffset { get; set; }
        
        /// <summary>
        /// The BOOL result is converted to bool, and any nonzero value reads as true. Dispatch
        /// finds this method only by DispId 5.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        bool StartPreview();
        
        /// <summary>
        /// Takes no parameters, so the dispatch call under DispId 6 carries an empty argument list.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        bool StopPreview();
        
        /// <summary>
        /// The returned BSTR is copied into a managed string and released by the marshaler, so the
        /// caller has nothing to free.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetCaptureInfo(bool fAllStats);
        
        /// <summary>
        /// filePath is passed as a BSTR, and a null string arrives at the control as a null BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        bool StartCapture([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string filePath);
        
        /// <summary>
        /// As with GetCaptureInfo, the result is a BSTR turned into a managed string, so the caller
        /// has nothing to free.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string StopCapture();
        
        /// <summary>
        /// No member of this interface uses DispIds 7 through 15. A new member given one of those
        /// ids must first be checked against the control's type library, or it may reach an
        /// existing method there.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        bool SetupCaptureDevice();
        
        /// <summary>
        /// Declared as a method, not a property. Redeclaring it as a property would send a
        /// property-get invoke flag, which no longer reaches the method at DispId 20.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        bool IsCaptureStarted();
        
        /// <summary>
        /// Its counterpart AppClose at DispId 22 returns void, so only the opening call of this
        /// pair can report failure to the caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        bool AppInit();
        
        /// <summary>
        /// Returns nothing to check, unlike the BOOL members; the same holds for CloseCOMLib and
        /// SetErrorCode.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(22)]
        void AppClose();
        
        /// <summary>
        /// The getter and Enable members for audio input, video codec and video format hold
        /// consecutive DispIds 23 through 28, in getter-then-Enable order.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetAudioInput();
        
        /// <summary>
        /// The name is passed as a BSTR, and the control decides which names it accepts; the same
        /// applies to EnableVideoCodec and EnableVideoFormat.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        bool EnableAudioInput([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string aName);
        
        /// <summary>
        /// Returns a BSTR turned into a managed string under DispId 25, and the caller frees
        /// nothing.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(25)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetVideoCodec();
        
        /// <summary>
        /// Late binding matches by DispId, not by parameter name, so renaming VCodecName has no
        /// effect on the call. Changing its type from string would change the marshaled VARIANT.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(26)]
        bool EnableVideoCodec([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string VCodecName);
        
        /// <summary>
        /// Returns a BSTR turned into a managed string under DispId 27, with no arguments.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(27)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetVideoFormat();
        
        /// <summary>
        /// A false result is the only sign here that the control refused the format string. The
        /// call under DispId 28 carries one BSTR argument.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(28)]
        bool EnableVideoFormat([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string videoFormat);
        
        /// <summary>
        /// DispId 29 is not used by any member of this interface, so muting sits at 30 and unmuting
        /// at 31.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(30)]
        bool MuteLineIn();
        
        /// <summary>
        /// Muting and unmuting are two separate methods rather than one method with a flag, and
        /// each returns its own bool.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(31)]
        bool UnMuteLineIn();
        
        /// <summary>
        /// Takes no arguments, so no owner window or other context is passed from managed code when
        /// the dialog is requested.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(32)]
        bool DisplayVideoCodecConfProp();
        
        /// <summary>
        /// Like the other dialog members, it reports the outcome only through its bool result.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(33)]
        bool ShowTVTunerProperty();
        
        /// <summary>
        /// C# int is 32 bits and matches the LONG parameter shown on CVEACClass, so any value from
        /// -2147483648 to 2147483647 passes unchanged. This declaration places no limit on which
        /// indexes are valid.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(34)]
        bool SwitchCaptureMode(int captureIndex);
        
        /// <summary>
        /// Returns void, so a caller has no result to check after this call. It pairs by name with
        /// IsCOMLibBuilt at DispId 36.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(35)]
        void CloseCOMLib();
        
        /// <summary>
        /// Reports its answer only as a bool, and takes no arguments.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(36)]
        bool IsCOMLibBuilt();
        
        /// <summary>
        /// The ULONG channel is a 32-bit unsigned value from 0 to 4294967295, so a negative int
        /// must be cast before it can be passed. The misspelled parameter name has no effect on
        /// dispatch.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(37)]
        bool Put_TVChannel(uint chnnelNumber);
        
        /// <summary>
        /// Takes no arguments and reports through a bool under DispId 38, like the other dialog
        /// members.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(38)]
        bool DisplayWMProfileProp();
        
        /// <summary>
        /// Another argument-free dialog member, at DispId 39, whose bool is its only result.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(39)]
        bool ShowSyncProp();
        
        /// <summary>
        /// Takes no arguments, so any state it checks belongs to the control itself. The result is
        /// returned as a bool.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(40)]
        bool MonitorCapturingState();
        
        /// <summary>
        /// Takes no argument and returns nothing, so through this declaration a caller passes no
        /// error code in and gets none back.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(41)]
        void SetErrorCode();
    }
}

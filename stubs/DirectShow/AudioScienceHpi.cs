// Stand-in for the AudioScience HPI / ASX SDK (hpi.h, asx.h) that the DAB graph (ASI8821_5500_HPI) calls,
// and for the C++/CLI module globals (Module1) that carry those SDK functions and a few DirectShow GUIDs.
// No AudioScience card is present here: the stand-in SDK has no subsystem, so every call on a tuner or
// mixer answers HPI_ERROR_NO_ADAPTER and the close/free calls do nothing.
using System;

public struct hpi_hsubsys
{
    public int unused;
}

public enum HPICONTROLSTATUS : ushort
{
    HPI_CONTROL_GENERIC = 0,
    HPI_CONTROL_CONNECTION = 1,
    HPI_CONTROL_VOLUME = 2,
    HPI_CONTROL_METER = 3,
    HPI_CONTROL_MUTE = 4,
    HPI_CONTROL_MULTIPLEXER = 5,
    HPI_CONTROL_AESEBUTX = 6,
    HPI_CONTROL_AESEBURX = 7,
    HPI_CONTROL_LEVEL = 8,
    HPI_CONTROL_TUNER = 9,
    HPI_CONTROL_UNUSED1 = 10,
    HPI_CONTROL_VOX = 11,
    HPI_CONTROL_UNUSED2 = 12,
    HPI_CONTROL_UNUSED3 = 13,
    HPI_CONTROL_UNUSED4 = 14,
    HPI_CONTROL_CHANNEL_MODE = 15,
    HPI_CONTROL_BITSTREAM = 16,
    HPI_CONTROL_SAMPLECLOCK = 17,
    HPI_CONTROL_MICROPHONE = 18,
    HPI_CONTROL_EQUALIZER = 19,
    HPI_CONTROL_COMPANDER = 20,
    HPI_CONTROL_COBRANET = 21,
    HPI_CONTROL_TONEDETECTOR = 22,
    HPI_CONTROL_SILENCEDETECTOR = 23,
    HPI_CONTROL_PAD = 24,
    HPI_CONTROL_SRC = 25,
    HPI_CONTROL_UNIVERSAL = 26,
}

public enum HPISOURCENODESTATUS : ushort
{
    HPI_SOURCENODE_NONE = 100,
    HPI_SOURCENODE_OSTREAM = 101,
    HPI_SOURCENODE_LINEIN = 102,
    HPI_SOURCENODE_AESEBU_IN = 103,
    HPI_SOURCENODE_TUNER = 104,
    HPI_SOURCENODE_RF = 105,
    HPI_SOURCENODE_CLOCK_SOURCE = 106,
    HPI_SOURCENODE_RAW_BITSTREAM = 107,
    HPI_SOURCENODE_MICROPHONE = 108,
    HPI_SOURCENODE_COBRANET = 109,
    HPI_SOURCENODE_ANALOG = 110,
    HPI_SOURCENODE_ADAPTER = 111,
    HPI_SOURCENODE_RTP_DESTINATION = 112,
    HPI_SOURCENODE_INTERNAL = 113,
    HPI_SOURCENODE_AVB_STREAM = 114,
    HPI_SOURCENODE_BLULINK = 115,
    HPI_SOURCENODE_AVB_AUDIO = 116,
}

public enum HPIDESTNODESTATUS : ushort
{
    HPI_DESTNODE_NONE = 200,
    HPI_DESTNODE_ISTREAM = 201,
    HPI_DESTNODE_LINEOUT = 202,
    HPI_DESTNODE_AESEBU_OUT = 203,
    HPI_DESTNODE_RF = 204,
    HPI_DESTNODE_SPEAKER = 205,
    HPI_DESTNODE_COBRANET = 206,
    HPI_DESTNODE_ANALOG = 207,
    HPI_DESTNODE_RTP_SOURCE = 208,
    HPI_DESTNODE_AVB_STREAM = 209,
    HPI_DESTNODE_INTERNAL = 210,
    HPI_DESTNODE_BLULINK = 211,
    HPI_DESTNODE_AVB_AUDIO = 212,
}

public enum HPITUNERBAND : ushort
{
    HPI_TUNER_BAND_INVALID = 0,
    HPI_TUNER_BAND_AM = 1,
    HPI_TUNER_BAND_FM = 2,
    HPI_TUNER_BAND_TV_NTSC_M = 3,
    HPI_TUNER_BAND_FM_STEREO = 4,
    HPI_TUNER_BAND_AUX = 5,
    HPI_TUNER_BAND_TV_PAL_BG = 6,
    HPI_TUNER_BAND_TV_PAL_I = 7,
    HPI_TUNER_BAND_TV_PAL_DK = 8,
    HPI_TUNER_BAND_TV_SECAM_L = 9,
    HPI_TUNER_BAND_DAB = 10
}

public enum HPIBITMAP : ushort
{
    HPI_TUNER_STATUS_LOCKED = 0x1000
}

public static unsafe class Module1
{
    /// <summary>Error the stand-in HPI returns: no adapter or subsystem is present on this machine.</summary>
    public const ushort HPI_ERROR_NO_ADAPTER = 101;

    public static readonly Guid CLSID_AudioInputDeviceCategory = new Guid("33D9A762-90C8-11d0-BD43-00A0C911CE86");
    public static readonly Guid MEDIASUBTYPE_RGB24 = new Guid("E436EB7D-524F-11CE-9F53-0020AF0BA770");

    public static ushort HPI_Tuner_SetFrequency(hpi_hsubsys* phSubSys, uint hControl, uint dwFreqInkHz) { return HPI_ERROR_NO_ADAPTER; }

    public static ushort HPI_Tuner_SetDabAudioService(hpi_hsubsys* phSubSys, uint hControl, uint index) { return HPI_ERROR_NO_ADAPTER; }

    public static ushort HPI_Tuner_SetBand(hpi_hsubsys* phSubSys, uint hControl, ushort wBand) { return HPI_ERROR_NO_ADAPTER; }

    public static ushort HPI_MixerClose(hpi_hsubsys* phSubSys, uint hMixer) { return HPI_ERROR_NO_ADAPTER; }

    public static ushort HPI_AdapterClose(hpi_hsubsys* phSubSys, ushort wAdapterIndex) { return HPI_ERROR_NO_ADAPTER; }

    public static void HPI_SubSysFree(hpi_hsubsys* phSubSys) { }

    /// <summary>Opens the HPI subsystem; there is none here.</summary>
    public static hpi_hsubsys* HPI_SubSysCreate() { return null; }

    public static ushort HPI_Tuner_GetBand(hpi_hsubsys* phSubSys, uint hControl, ushort* pwBand) { *pwBand = 0; return HPI_ERROR_NO_ADAPTER; }

    public static ushort HPI_Tuner_GetStatus(hpi_hsubsys* phSubSys, uint hControl, ushort* pwStatusMask, ushort* pwStatus) { *pwStatusMask = 0; *pwStatus = 0; return HPI_ERROR_NO_ADAPTER; }

    public static ushort HPI_Tuner_GetDabMultiplexName(hpi_hsubsys* phSubSys, uint hControl, out string name) { name = null; return HPI_ERROR_NO_ADAPTER; }

    public static ushort HPI_Tuner_GetDabAudioServiceCount(hpi_hsubsys* phSubSys, uint hControl, uint* pdwCount) { *pdwCount = 0; return HPI_ERROR_NO_ADAPTER; }

    public static ushort HPI_Tuner_GetDabAudioServiceName(hpi_hsubsys* phSubSys, uint hControl, uint index, out string name) { name = null; return HPI_ERROR_NO_ADAPTER; }

    public static ushort HPI_Tuner_GetDabAudioInfo(hpi_hsubsys* phSubSys, uint hControl, out string info) { info = null; return HPI_ERROR_NO_ADAPTER; }

    public static string HPI_GetErrorText(int wError)
    {
        return wError == 0 ? "No error." : (wError == HPI_ERROR_NO_ADAPTER ? "No AudioScience adapter is present." : string.Format("HPI error {0}.", wError));
    }

    /// <summary>ASX error code of the last call on the object; a null handle is invalid.</summary>
    public static int ASX_Error_GetLast(void* hObject) { return hObject == null ? ASX_ERROR_INVALID_HANDLE : 0; }

    public const int ASX_ERROR_INVALID_HANDLE = 2;

    public static void ASX_Recorder_Stop(void* hRecorder) { }

    public static void ASX_Recorder_Close(void* hRecorder) { }

    public static void ASX_System_Delete(void* hSystem) { }
}

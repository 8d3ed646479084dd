// Stand-in for the native DirectShow / COM / Win32 types that the C++/CLI code reaches as raw pointers
// from the global namespace (strmif.h, control.h, GMFBridge, Elecard IModuleConfig, QuickTime source,
// windef.h). No member of them is called; they only type the pointers the graphs hold.
// COM interfaces are interfaces (pointer fields to them compile with warning CS8500, and managed
// fields of them can be null); plain C structs are structs.
using System;
using System.Runtime.InteropServices;

public interface IUnknown { }
public interface IGraphBuilder { }
public interface IBaseFilter { }
public interface IMediaControl { }
public interface IMediaSeeking { }
public interface IMediaEventEx { }
public interface ICurrentPosition { }
public interface IAMDroppedFrames { }
/// <summary>Stands in for GMFBridge's IGMFBridgeController.</summary>
public interface IGMFBridgeController { }
/// <summary>Stands in for Elecard's / MainConcept's IModuleConfig.</summary>
public interface IModuleConfig { }
/// <summary>Stands in for the QuickTime source filter's IQTSource.</summary>
public interface IQTSource { }

/// <summary>Stands in for windef.h HWND__ (a window handle is a pointer to it).</summary>
[StructLayout(LayoutKind.Sequential)]
public struct HWND__
{
    public int unused;
}

/// <summary>Stands in for windef.h RECT (tagRECT).</summary>
[StructLayout(LayoutKind.Sequential)]
public struct tagRECT
{
    public int left;
    public int top;
    public int right;
    public int bottom;
}

/// <summary>Stands in for the DirectShow category CLSIDs of uuids.h as the C++/CLI code names them.</summary>
public static class CLSID
{
    public static readonly Guid CLSID_LegacyAmFilterCategory = new Guid("083863F1-70DE-11d0-BD40-00A0C911CE86");
    /// <summary>Plug-in filters are enumerated in the legacy DirectShow filter category.</summary>
    public static readonly Guid CLSID_DirectShowPluginClsid = CLSID_LegacyAmFilterCategory;
}

/// <summary>Stands in for the filter category GUIDs the C++/CLI code names.</summary>
public static class FilterCategories
{
    public static readonly Guid CLSID_LegacyAmFilterCategory = CLSID.CLSID_LegacyAmFilterCategory;
    public static readonly Guid CLSID_AVInputDeviceCategory = CLSID.CLSID_LegacyAmFilterCategory;
    public static readonly Guid CLSID_AVCompressorCategory = CLSID.CLSID_LegacyAmFilterCategory;
    public static readonly Guid CLSID_AVSplitterCategory = CLSID.CLSID_LegacyAmFilterCategory;
    public static readonly Guid CLSID_AVMultiplexerCategory = CLSID.CLSID_LegacyAmFilterCategory;
}

/// <summary>Stands in for ks.h / ksmedia.h kernel-streaming category GUIDs.</summary>
public static class ClassId
{
    public static readonly Guid AM_KSCATEGORY_CAPTURE = new Guid("65E8773D-8F56-11D0-A3B9-00A0C9223196");
    public static readonly Guid _GUID_7a5de1d3_01a1_452c_b481_4fa2b96271e8 = new Guid("7a5de1d3-01a1-452c-b481-4fa2b96271e8");
}

/// <summary>Stands in for winerror.h HRESULT codes.</summary>
public enum Hresults
{
    S_OK = 0,
    E_FAIL = unchecked((int)0x80004005)
}

/// <summary>Stands in for winerror.h HRESULT codes (second spelling the code uses).</summary>
public static class Consts
{
    public const int E_INVALIDARG = unchecked((int)0x80070057);
}

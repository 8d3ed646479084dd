// Stand-in for the Windows Media Format SDK (wmsdkidl.h) interfaces the code holds as raw pointers,
// and its WM_MEDIA_TYPE struct. The Windows Media runtime can't run here; no member is called.
using System;
using System.Runtime.InteropServices;

public interface IWMProfile3 { }
public interface IWMProfileManager { }
public interface IWMCodecInfo3 { }
public interface IWMWriter { }
public interface IWMWriterAdvanced { }
public interface IWMWriterNetworkSink { }
public interface IWMReader { }
public interface IWMReaderAdvanced { }
public interface IWMHeaderInfo { }
public interface IWMSyncReader { }
public interface IWMIndexer2 { }

/// <summary>Stands in for WM_MEDIA_TYPE (_WMMediaType).</summary>
[StructLayout(LayoutKind.Sequential)]
public struct _WMMediaType
{
    public Guid majortype;
    public Guid subtype;
    public int bFixedSizeSamples;
    public int bTemporalCompression;
    public uint lSampleSize;
    public Guid formattype;
    public IntPtr pUnk;
    public uint cbFormat;
    public IntPtr pbFormat;
}

/// <summary>
/// Stands in for the Windows Media Format SDK entry points (wmvcore.dll). The runtime is not
/// present here, so each factory answers E_NOTIMPL and hands back no object.
/// </summary>
public static unsafe class WMFormatSdk
{
    public const int E_NOTIMPL = unchecked((int)0x80004001);

    public static int WMCreateProfileManager(IWMProfileManager** ppProfileManager)
    {
        *ppProfileManager = null;
        return E_NOTIMPL;
    }

    public static int WMCreateIndexer(IWMIndexer2** ppIndexer)
    {
        *ppIndexer = null;
        return E_NOTIMPL;
    }
}

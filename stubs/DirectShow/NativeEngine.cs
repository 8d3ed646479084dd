// Stand-in for the native (unmanaged C++) helper objects of the capture engine that the C++/CLI code
// holds as raw pointers: sample-grabber and index callbacks, the WMV recompressor, the IIS Smooth
// Streaming mux and the BDA tune request. They live inside DirectShow / Windows Media graphs, which
// can't run here, so they carry no state and their free functions release nothing.
using System;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential)]
public struct ASFIndexCallbackImp
{
    private IntPtr hEvent;

    /// <summary>The callback signals this event when indexing is done.</summary>
    public unsafe ASFIndexCallbackImp(void* hEvent)
    {
        this.hEvent = (IntPtr)hEvent;
    }
}

[StructLayout(LayoutKind.Sequential)]
public struct WMBufferPassCallbackImp
{
    private int unused;
}

[StructLayout(LayoutKind.Sequential)]
public struct SampleGrabberCB
{
    private int unused;
}

[StructLayout(LayoutKind.Sequential)]
public struct CWMVRecompress
{
    private int unused;
}

[StructLayout(LayoutKind.Sequential)]
public struct IISSmoothStreamingMux
{
    private int finished;

    internal void SetFinished() { finished = 1; }
}

[StructLayout(LayoutKind.Sequential)]
public struct ExTuneRequest
{
    private int unused;
}

public static unsafe class ModIISSmoothStreamingMux
{
    public static void JvProps_SetFinishedFlag(IISSmoothStreamingMux* mux)
    {
        mux->SetFinished();
    }
}

/// <summary>
/// Stand-in for the native module functions of the engine: ACM driver listing and the
/// Smooth Streaming mux teardown. Nothing native runs here.
/// </summary>
public static unsafe class NativeMethods
{
    public static void printDriverDetails() { }

    public static void EndSmoothStreamingMux(IISSmoothStreamingMux* mux)
    {
        mux->SetFinished();
    }

    public static void deallocateResources(IISSmoothStreamingMux* mux)
    {
        mux->SetFinished();
    }
}

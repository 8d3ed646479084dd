/*
 * The graph CVEditPlayer uses for MPEG program streams and MPEG-2 transport streams; it keeps the
 * base index handling and passes disposal to the base graph once.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

using CaptureAndConvert.Graphs;

namespace CaptureAndConvert.VelreZa
{
  public class PSMpeg2PlaybackGraph : PlaybackGraph
  {
    private bool isDisposed;

    public PSMpeg2PlaybackGraph()
    {
      this.isDisposed = false;
    }

    protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      LnLog("PSMpeg2PlaybackGraph::Dispose...");
      if (!this.isDisposed)
      {
        try
        {
        }
        finally
        {
          // Base disposal runs only on the first call; every call still marks the graph as
          // Disposed.
          base.Dispose(disposing);
        }
      }
      this.isDisposed = true;
      this.graphState = GraphState.Disposed;
      LogLn("PSMpeg2PlaybackGraph::Dispose done.");
    }
  }
}

/*
 * The graph CVEditPlayer creates for MP3 files; it ignores index-file requests and passes disposal
 * to the base graph once.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

using CaptureAndConvert.Graphs;

namespace CaptureAndConvert.VelreZa
{
  public class MP3PlaybackGraph : PlaybackGraph
  {
    private bool isDisposed;

    public MP3PlaybackGraph()
    {
      this.isDisposed = false;
    }

    /// <summary>
    /// MP3 playback takes no index file, so the request is ignored.
    /// </summary>
    public override void UseIndexFile([MarshalAs(UnmanagedType.U1)] bool enableIndex)
    {
    }

    protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      LnLog("MP3PlaybackGraph::Dispose...");

      if (!this.isDisposed)
      {
        try
        {
        }
        finally
        {
          // Runs only on the first call; later calls only set the state to Disposed again.
          base.Dispose(disposing);
        }
      }
      this.isDisposed = true;
      this.graphState = GraphState.Disposed;
      LogLn("MP3PlaybackGraph::Dispose done.");
    }
  }
}

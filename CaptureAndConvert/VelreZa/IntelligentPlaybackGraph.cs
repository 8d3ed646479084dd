/*
 * A playback graph created by CVEditPlayer.BuildIntelliGraph that keeps the container and encoding
 * types handed to it, ignores index-file requests, and passes disposal to the base graph once.
 */
using System.Runtime.InteropServices;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.VelreZa
{
  public class IntelligentPlaybackGraph : PlaybackGraph
  {
    private bool isDisposed;
    private VideoContainerType videoContainerType;
    private VideoEncodingType videoEncodingType;

    public IntelligentPlaybackGraph(VideoContainerType videoContainerType, VideoEncodingType videoEncodingType)
    {
      this.isDisposed = false;
      this.videoContainerType = videoContainerType;
      this.videoEncodingType = videoEncodingType;
    }

    /// <summary>
    /// Index files are not used by this graph, so the request is ignored.
    /// </summary>
    public override void UseIndexFile([MarshalAs(UnmanagedType.U1)] bool enableIndex)
    {
    }

    protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      LnLog("IntelligentPlaybackGraph::Dispose...");

      if (!this.isDisposed)
      {
        try
        {
        }
        finally
        {
          // Base disposal runs only on the first call; every call still marks the graph state as
          // Disposed.
          base.Dispose(disposing);
        }
      }
      this.isDisposed = true;
      this.graphState = GraphState.Disposed;
      LogLn("IntelligentPlaybackGraph::Dispose done.");
    }
  }
}

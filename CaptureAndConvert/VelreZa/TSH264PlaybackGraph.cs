/*
 * H.264 transport-stream graph that holds an unmanaged filter pointer starting as null, plus a
 * disposed flag.
 */
using System.Runtime.CompilerServices;


namespace CaptureAndConvert.VelreZa
{
  public class TSH264PlaybackGraph : PlaybackGraph
  {
    /// <summary>
    /// Unmanaged filter pointer, null until set elsewhere.
    /// </summary>
    private unsafe IBaseFilter* pLatmDemuxer;
    private bool isDisposed;

    public unsafe TSH264PlaybackGraph()
    {
      this.pLatmDemuxer = null;
      this.isDisposed = false;
    }
  }
}

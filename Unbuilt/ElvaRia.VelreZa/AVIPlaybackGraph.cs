/*
 * Specializes the playback graph for AVI files by choosing which decoder-adding routine to run
 * from the Windows version held in the static detector. The base-class constructor runs first and
 * publishes that detector, so it is already set when these methods run. Requests to use an index
 * file are accepted and ignored. Disposal runs the base-class cleanup only once and marks the
 * graph state as disposed.
 */
namespace ElvaRia.VelreZa;

using System.Runtime.InteropServices;
using ElvaRia.VelreZa.BuildRenderer;

public partial class AVIPlaybackGraph : PlaybackGraph
{
    private bool isDisposed;

    public AVIPlaybackGraph()
    {
        bool success = false;

        try
        {
            isDisposed = false;
            success = true;
        }
        finally
        {
            if (!success)
            {
                Dispose();
            }
        }
    }

    /// <summary>
    /// UseIndexFile is implemented just because of the inherited interface.
    /// AVIPlaybackGraph doesn't use any index file playback.
    /// </summary>
    public override void UseIndexFile([MarshalAs(UnmanagedType.U1)] bool enableIndex)
    {
    }

    protected override void AddVideoDecoder()
    {
        // Windows 7 takes the second video decoder path; every other detected version, including
        // Vista and Server 2008, takes the first.
        if (CVEditPlayerDShowUtils.osDetector.IsWindows7)
        {
            this.AddVideoDecoder2();
        }
        else
        {
            this.AddVideoDecoder1();
        }
    }

    protected override void AddAudioDecoder()
    {
        int hr = CVEditPlayerDShowUtils.E_FAIL;

        // Audio uses a wider version set than video: Windows 7, Vista and Server 2008 all take the
        // second path, and anything else takes the first.
        if (CVEditPlayerDShowUtils.osDetector.IsWindows7 ||
            CVEditPlayerDShowUtils.osDetector.IsWindowsVista ||
            CVEditPlayerDShowUtils.osDetector.IsWindowsServer2008)
        {
            this.AddAudioDecoder2();
        }
        else
        {
            this.AddAudioDecoder1();
        }
    }

    protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
        this.Log("Start to dispose AVIPlaybackGraph");

        // The flag keeps base.Dispose from running twice. On a repeated call the graph is still
        // re-marked as disposed and both log lines are written again.
        if (!isDisposed)
        {
            try
            {

            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        isDisposed = true;
        graphState = CVEditPlayerGraphState.Disposed;

        this.Log("AVIPlaybackGraph is disposed");
    }
}

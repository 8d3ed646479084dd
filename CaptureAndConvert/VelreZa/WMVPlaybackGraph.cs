/*
 * The graph CVEditPlayer uses for ASF files and for every HTTP URL source. It ignores index-file
 * requests and can start a named background thread that runs LogBufferProgress. Exit and disposal
 * are both handed to the base graph, with disposal done only once.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;

using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.VelreZa
{
  public partial class WMVPlaybackGraph : PlaybackGraph
  {
    private bool isDisposed;
    private bool isBuffering;

    public WMVPlaybackGraph()
    {
      this.isDisposed = false;
      this.isBuffering = false;
    }

    /// <summary>
    /// Index files are not used by this graph, so the request is ignored.
    /// </summary>
    public override void UseIndexFile([MarshalAs(UnmanagedType.U1)] bool enableIndex)
    {
    }

    public override void Exit()
    {
      base.Exit();
    }

    protected void StartBufferProgressReportingThread()
    {
      // A new thread from ThreadFactory runs LogBufferProgress; each call starts another thread.
      Thread thread = ThreadFactory.CreateThread(
        new ThreadStart(this.LogBufferProgress)
      );
      thread.Name = "Buffer Progress Thread";
      thread.Start();
    }

    protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      LnLog("WMVPlaybackGraph::Dispose...");

      if (!this.isDisposed)
      {
        try
        {
        }
        finally
        {
          // Base disposal runs only on the first call; every call still sets the state to
          // Disposed.
          base.Dispose(disposing);
        }
      }
      this.isDisposed = true;
      this.graphState = GraphState.Disposed;
      LogLn("WMVPlaybackGraph::Dispose done.");
    }
  }
}

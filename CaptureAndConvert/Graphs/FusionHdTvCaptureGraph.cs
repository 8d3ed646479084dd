/*
 * This is the Fusion card variant of the analogue TV capture graph. Once the base constructor has
 * built its state, this class sets a 320 by 240 preview and marks the graph as tuned. Public
 * static tables hold filter friendly names, with Hauppauge and DVico spellings side by side, plus
 * the needed filters and their categories. PrepareForCapture stops the graph and removes the
 * preview audio link before handing over to the base class. Capture file names are forced to the
 * AVI extension, and Dispose releases base resources once before marking the graph disposed.
 */
using System;
using System.Diagnostics;
using System.IO;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;
using DirectShowLib;
using Process = System.Diagnostics.Process;

namespace CaptureAndConvert.Graphs
{
  /// <summary>
  /// Manage DirectShow graph for Fusion HDTV.
  /// </summary>
  public class FusionHdTvCaptureGraph : AnalogueTvCaptureGraph
  {
    private bool isDisposed;

    #region Constructors

    /// <summary>
    /// The public constructor, calls the base-class constructor and sets the defaults.
    /// </summary>
    public FusionHdTvCaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
      : base(device, videoPanelInput)
    {
      // This is set true only after every default is assigned. If anything throws first, the
      // finally block disposes the partly built object so the base class's resources are not left
      // held.
      bool completedConstructor = false;
      try
      {
        this.isDisposed = false;

        this.previewWidth = 320;
        this.previewHeight = 240;

        this.isTunedToAChannel = true;

        completedConstructor = true;
      }
      finally
      {
        if (completedConstructor == false)
        {
          Dispose();
        }
      }
    } //constructor

    /// <summary>
    /// The graph is stopped before the preview audio connection is removed, since DirectShow
    /// generally needs a stopped graph to change pin connections. Base preparation then runs on
    /// that reduced graph.
    /// </summary>
    public override void PrepareForCapture()
    {
      LnLog("FusionHdTvCaptureGraph::PrepareForCapture...");
      StopGraph();

      DisconnectPreviewAudio();
      base.PrepareForCapture();
      LogLn("FusionHdTvCaptureGraph::PrepareForCapture done.");
    } //PrepareForCapture
    #endregion // Constructors

    #region Properties

    //constants for filter Friendly Names as seen in GraphEdit's (Graph -> Insert Filters) menu:

    //filters that are installed by Fusion drivers:
    public static string[] PossibleVideoDeviceNames =
    {
      "Hauppauge WinTV Digital/Analog Video",
      "DVico Fusion Digital/Analog Video",
    };
    public static string[] PossibleCrossbarNames =
    {
      "Hauppauge WinTV Digital/Analog Video Crossbar",
      "DVico Fusion Digital/Analog Video Crossbar",
    };
    public static string[] PossibleTvTunerNames =
    {
      "Hauppauge WinTV Digital/Analog TV Tuner",
      "DVico Fusion Digital/Analog TV Tuner",
    };
    public static string[] PossibleTvAudioNames =
    {
      "Hauppauge WinTV Digital/Analog TV Audio",
      "DVico Fusion Digital/Analog TV Audio",
    };
    public static string[] PossibleBDAReceiverNames =
    {
      "Hauppauge WinTV Digital/Analog BDA ATSC DTFT Stream Processor",
      "Hauppauge WinTV Digital/Analog BDA DVB Stream Processor",
      "DViCO Fusion Digital/Analog BDA ATSC DTFT Stream Processor",
      "DViCO Fusion Digital/Analog BDA DVB Stream Processor",
    };
    public static string[] PossibleBDASourceNames =
    {
      "Hauppauge WinTV Digital/Analog BDA ATSC Sourcing",
      "Hauppauge WinTV Digital/Analog BDA DVBS Sourcing",
      "Hauppauge WinTV Digital/Analog BDA DVBT Sourcing",
      "DViCo Fusion Digital/Analog BDA ATSC Sourcing",
      "DViCo Fusion Digital/Analog BDA DVBS Sourcing",
      "DViCo Fusion Digital/Analog BDA DVBT Sourcing",
    };

    //filters that come with stock Windows:
    public static string[] stockFilterFileNames =
     {
        "X-bar RF TV Tuner.ax",
        "wdmcrsbar.dll",
    };
    /// <summary>
    /// Lines up by position with NeededFilterCategories, three entries each. The entry at a given
    /// index in one array describes the same filter as the entry at that index in the other.
    /// </summary>
    public static string[] NeededFilterNames =
    {
        "Fusion TV Audio for Mpeg Capture",
        "Fusion TV Tuner for Mpeg Capture",
        "Fusion TV VBI for Mpeg Capture",
    }; //NeededFilterNames

    public static Guid[] NeededFilterCategories =
    {
      FilterCategory.AMKSVideo,
      FilterCategory.AMKSVideo,
      FilterCategory.AMKSVBI,
    }; //NeededFilterCategories

    /// <summary>
    /// Possible video inputs for this card.
    /// </summary>
    public override TunerInput[] AvailableVideoInputs
    {
      get
      {
        // A new array is built on each call, so a caller that changes it cannot alter what later
        // callers get.
        return new TunerInput[]
      {
        TunerInput.Composite,
        TunerInput.AnalogueTV,
        TunerInput.SVideo,
      };
      }
    }

    /// <summary>
    /// Possible audio inputs for this card.
    /// </summary>
    public override AudioInput[] AvailableAudioInputs
    {
      get
      {
        return new AudioInput[]
      {
        AudioInput.StereoRca,
        AudioInput.Tv,
      };
      }
    }

    /// <summary>
    /// Write-only override. Any extension in the given name is replaced with the AVI constant, and
    /// a name without one gets it appended, before the field is set.
    /// </summary>
    public override string CaptureFilename
    {
      set
      {
        value = Path.ChangeExtension(value, Constants.FILE_EXTENSION_AVI);
        this.captureFilename = value;
      }
    }

    #endregion // Properties

    #region Methods

    protected override void Dispose(bool disposing)
    {
      LnLog("FusionHdTvCaptureGraph::Dispose...");
      // Base disposal runs only on the first call. Later calls skip it but still mark the graph
      // disposed and log.
      if ((this.isDisposed == false))
      {
        try
        {
        }
        finally
        {
          base.Dispose(disposing);
        }
      }

      this.isDisposed = true;
      graphState = GraphState.Disposed;
      LogLn("FusionHdTvCaptureGraph::Dispose done.");
    } //Dispose

    #endregion // Methods

  } //class FusionHdTvCaptureGraph

} //namespace CaptureAndConvert.Graphs

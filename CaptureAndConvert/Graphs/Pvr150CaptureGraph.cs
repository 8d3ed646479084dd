/*
 * This is the capture graph for the PVR150 card, built on the analogue TV graph. The constructor
 * sets the default capture file, tuner input, Stereo35mm audio and tuned state, and disposes
 * itself if any step throws. Static tables list the card's friendly filter names and the needed
 * filters with their categories. ConnectPvrMpegStream wires the MPEG path: video capture into the
 * hardware multiplexer, then the multiplexer into the file writer. Capture names are forced to the
 * MPG extension.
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
  /// Manages DirectShow graph for PVR150.
  /// </summary>
  public class Pvr150CaptureGraph : AnalogueTvCaptureGraph
  {
    private bool isDisposed;

    #region Constructors

    /// <summary>
    /// The public constructor, calls the base-class constructor and sets the defaults.
    /// </summary>
    public Pvr150CaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
      : base(device, videoPanelInput)
    {
      // Stays false until every default is set, so a throw partway through makes the finally block
      // dispose the partly built graph.
      bool completedConstructor = false;
      try
      {
        isDisposed = false;

        // Set default filename.
        captureFilename = pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile(("capture" + Constants.FILE_EXTENSION_MPG));

        // The cast stores the enum's integer value in inputType.
        inputType = (int)TunerInputType.Tuner;

        // Default audio is Stereo35mm, one of the two inputs AvailableAudioInputs lists.
        audioInput = AudioInput.Stereo35mm;

        isTunedToAChannel = true;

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

    #endregion // Constructors
    #region Properties

    public static string[] PossibleVideoDeviceNames =
    {
        "WinTV PVR150"
      };
    public static string[] PossibleAudioDeviceNames =
    {
        "AVerMedia TV Capture Audio"
      };
    public static string[] PossibleCrossbarNames =
    {
        "WinTV PVR150 Video Crossbar",
      };
    public static string[] PossibleTvTunerNames =
    {
        "WinTV PVR150 TV Tuner",
      };
    public static string[] PossibleTvAudioNames =
    {
        "WinTV PVR150 TV Audio",
      };
    public static string[] PossibleEncoderNames =
    {
        "WinTV PVR150 Capture",
      };

    public static string[] stockFilterFileNames =
    {
      "X-bar RF TV Tuner.ax",
      "wdmcrsbar.dll"
    };

    public static string[] NeededFilterNames =
    {
      "WinTV PVR150 Audio Filter",
      "WinTV PVR150 Tuner Filter",
      "WinTV PVR150 Multiplexer Filter",
    };

    /// <summary>
    /// Lines up by position with NeededFilterNames: the audio filter with AMKSAudio, the tuner with
    /// AMKSTVTuner, and the multiplexer with AMKSMultiplexer.
    /// </summary>
    public static Guid[] NeededFilterCategories =
    {
      FilterCategory.AMKSAudio,
      FilterCategory.AMKSTVTuner,
      FilterCategory.AMKSMultiplexer,
    };

    /// <summary>
    /// Possible video inputs for this card.
    /// </summary>
    public override TunerInput[] AvailableVideoInputs
    {
      get
      {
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
        AudioInput.Stereo35mm,
        AudioInput.Tv,
      };
      }
    }

    /// <summary>
    /// Replaces or appends the MPG constant as the extension before storing, so a name given with
    /// any other extension is stored with the MPG one.
    /// </summary>
    public override string CaptureFilename
    {
      set
      {
        value = Path.ChangeExtension(value, Constants.FILE_EXTENSION_MPG);
        this.captureFilename = value;
      }
    }

    #endregion // Properties
    #region Methods

    protected void ConnectPvrMpegStream()
    {
      LnLog("ConnectPvrMpegStream...");
      pDShowFactory.TryConnectVideoCaptureToHauppaugeMPEG2Multiplexer(3, 0, false);
      pDShowFactory.TryConnectHauppaugeHWMuxerToCVFileWriter();
      LogLn("ConnectPvrMpegStream done.");
    }

    /// <summary>
    /// isDisposed guards base disposal so it is called once. Repeated calls only set the state to
    /// Disposed and log.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      Log("Start to dispose Pvr150CaptureGraph");
      if ((isDisposed == false))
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
      graphState = GraphState.Disposed;
      Log("Pvr150CaptureGraph is disposed");
    } //Dispose

    #endregion // Methods
  } //class Pvr150CaptureGraph

} //namespace CaptureAndConvert.Graphs

/*
 * This is the capture graph for the PVR USB2 device and the base of the PVR2 USB2 variant. The
 * constructor sets the default MPG capture file, tuner input, Stereo35mm audio and tuned state,
 * and clears the driver and stream flags, disposing itself if a step throws. Static tables list
 * the device's friendly filter names, stock Windows filter files, the driver's filter files, and
 * the needed filters with matching categories. Capture names are forced to the MPG extension, and
 * Dispose releases base resources once.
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
  /// Class to manage DirectShow for Hauppauge WinTV PVR USB2.
  /// </summary>
  public class PvrUsb2CaptureGraph : AnalogueTvCaptureGraph
  {
    private bool usingNewDriver = false;
    private bool isDisposed;

    public static string[] PossibleVideoDeviceNames =
    {
        "Hauppauge WinTV PVR USB2 Video Encoder"
    };

    public static string[] PossibleCrossbarNames =
    {
        "Hauppauge WinTV PVR USB2 Crossbar" 
      };
    public static string[] PossibleTvTunerNames =
    {
        "Hauppauge WinTV PVR USB2 TV Tuner" 
      };
    public static string[] PossibleTvAudioNames =
    {
        "Hauppauge WinTV PVR USB2 TV Audio" 
      };

    //filters that come with stock Windows:
    public static string[] stockFilterFileNames =
    {
        "X-bar RF TV Tuner.ax",
        "wdmcrsbar.dll",
    };

    //filters that are installed by WinTV:
    public static string[] filterFileNames =
    {
        "Hauppauge WinTV PVR USB Encoder.ax",
        "Hauppauge Video Tuner PVR.ax",
        "Hauppauge TV Audio PVR.ax",
    };

    /// <summary>
    /// Lines up by position with NeededFilterCategories: the audio filter with AMKSAudio and the
    /// tuner filter with AMKSTVTuner.
    /// </summary>
    public static string[] NeededFilterNames =
    {
      "Hauppauge WinTV PVR USB2 Audio Filter",
      "Hauppauge WinTV PVR USB2 TV Tuner Filter",
    };

    public static Guid[] NeededFilterCategories =
    {
      FilterCategory.AMKSAudio,
      FilterCategory.AMKSTVTuner,
    };

    /// <summary>
    /// The public constructor, calls the base-class constructor and sets the defaults.
    /// </summary>
    public PvrUsb2CaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
      : base(device, videoPanelInput)
    {
      bool completedConstructor = false;
      try
      {
        this.usingNewDriver = false;
        this.isDisposed = false;
        // Starts false for each new graph. The field is protected, so subclasses share it.
        this.videoCaptureStreamConnected = false;

        //set default filename
        this.captureFilename = pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile(("capture" + Constants.FILE_EXTENSION_MPG));

        this.inputType = (int)TunerInputType.Tuner;
        // Default audio is Stereo35mm, one of the two inputs AvailableAudioInputs offers.
        audioInput = AudioInput.Stereo35mm;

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
    /// Write-only setter. The constructor's default goes straight to the field rather than through
    /// this setter, and it already ends in the MPG constant.
    /// </summary>
    public override string CaptureFilename
    {
      set
      {
        value = Path.ChangeExtension(value, Constants.FILE_EXTENSION_MPG);
        this.captureFilename = value;
      }
    }

    /// <summary>
    /// isDisposed limits base disposal to a single run. The state is set to Disposed and logged on
    /// every call.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      Log("Start to dispose PvrUsb2CaptureGraph");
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
      Log("PvrUsb2CaptureGraph is disposed");
    } //Dispose

    /// <summary>
    /// Shared with subclasses; it is initialized false here and set false again in the constructor.
    /// </summary>
    protected bool videoCaptureStreamConnected = false;

  } //class PvrUsb2CaptureGraph

} //namespace CaptureAndConvert.Graphs

/*
 * This is the variant of the PVR USB2 graph for the PVR2 USB2 device. Its static name tables hide
 * the parent's with new, so reads through this class get the PVR2 names while reads through the
 * parent still get the parent's; static fields are not virtual. The constructor runs after the
 * parent's, which has already set the default file, input and audio, so it only marks the graph
 * tuned.
 */
using System.Diagnostics;
using System.IO;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;
using DirectShowLib;
using Process = System.Diagnostics.Process;

namespace CaptureAndConvert.Graphs
{
  /// <summary>
  /// Manage DirectShow for Hauppauge WinTV PVR2 USB2
  /// </summary>
  public class Pvr2Usb2CaptureGraph : PvrUsb2CaptureGraph
  {
    private bool isDisposed;

    public static new string[] PossibleVideoDeviceNames =
    {
        "Hauppauge WinTV PVR2 USB2 Encoder" 
      };
    public static new string[] PossibleCrossbarNames =
    {
        "Hauppauge WinTV PVR2 USB2 Crossbar" 
      };
    public static new string[] PossibleTvTunerNames =
    {
        "Hauppauge WinTV PVR2 USB2 TvTuner" 
      };
    public static new string[] PossibleTvAudioNames =
    {
        "Hauppauge WinTV PVR2 USB2 TvAudio" 
      };
    /// <summary>
    /// Declared without new because the parent has no table of this name.
    /// </summary>
    public static string[] PossibleEncoderNames =
    {
      "Hauppauge WinTV PVR2 USB2 Device",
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

    public override string CaptureFilename
    {
      set
      {
        value = Path.ChangeExtension(value, Constants.FILE_EXTENSION_MPG);
        // Goes through the parent setter, which applies the MPG extension again. Changing an
        // extension twice gives the same result as changing it once, so the stored name matches a
        // single change.
        base.CaptureFilename = value;
      }
    }

    /// <summary>
    /// The public constructor, calls the base-class constructor.
    /// </summary>
    public Pvr2Usb2CaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
      : base(device, videoPanelInput)
    {
      bool completedConstructor = false;
      try
      {
        this.isDisposed = false;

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
    /// Dispose chains through two guards, first this class's flag and then the parent's, each
    /// letting base disposal run at most once.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      Log("Start to dispose Pvr2Usb2CaptureGraph");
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
      Log("Pvr2Usb2CaptureGraph is disposed");
    } //Dispose

  } //class Pvr2Usb2CaptureGraph

} //namespace CaptureAndConvert.Graphs

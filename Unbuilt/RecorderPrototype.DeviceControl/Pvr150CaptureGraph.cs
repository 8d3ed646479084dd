/*
 * Adapts the TV capture graph to the PVR-150 card. Its static name arrays let the factory detect
 * it. Capture adds an encoder and a file dumper and connects the MPEG stream, and preview removes
 * the encoder and the writer again. The recorded file always gets an .mpg extension.
 */
using System;
using DirectShowLib;
using DirectX.Capture;
using RecorderPrototype.DirectShowFilters;

namespace RecorderPrototype.DeviceControl
{
	public partial class Pvr150CaptureGraph : TvCaptureGraph
	{
		public static string[] PossibleVideoDeviceNames = new string[]{	"Hauppauge WinTV PVR PCI II Capture"};
		public static string[] PossibleAudioDeviceNames = new string[]{	"Hauppauge WinTV PVR PCI II ([23"};
		public static string[] PossibleCrossbarNames = new string[]{	"Hauppauge WinTV PVR PCI II Crossbar"};
		public static string[] PossibleTvTunerNames = new string[]{	"Hauppauge WinTV PVR PCI II TvTuner"};
		public static string[] PossibleTvAudioNames = new string[]{	"Hauppauge WinTV PVR PCI II TvAudio"};

		bool isDisposed = false;
		/* Some properties */
		int instance = 0;
		public int CardInstance
		{
			get { return instance; }
		}

		/// <summary>
		/// ChangeExtension replaces or appends the extension: "show.avi" becomes "show.mpg", and
		/// "show" also becomes "show.mpg".
		/// </summary>
		public override string CaptureFilename
		{
			set 
			{
				value = System.IO.Path.ChangeExtension(value, ".mpg");
				base.CaptureFilename = value;
			}
		}		
		
		
		protected IntPtr pColorConverter = IntPtr.Zero;

		/// <summary>
		/// The base PrepareForCapture is not called; this sequence replaces it completely.
		/// </summary>
		protected override void PrepareForCapture()
		{
			AddPvrEncoder();
			AddFileDumper();
			ConnectPvrMpegStream();
		}
		
		/// <summary>
		/// Undoes PrepareForCapture without calling the base PrepareForPreview.
		/// </summary>
		protected override void PrepareForPreview()
		{
			RemovePvrEncoder();
			RemoveFileWriter();
		}

		}
}

/*
 * Detects the installed capture hardware, builds a DirectShow graph for it, and picks a conversion
 * graph from a source file's extension. Each capture factory reads the device lists once, then
 * tries known card classes in a fixed order, matching each class's static name arrays against the
 * lists. The first class whose required devices are all found gets the preview window and device
 * names assigned, is built, and is returned. CreateCaptureGraph falls back to a generic graph on
 * the first device of each list, while CreateTvCaptureGraph throws instead. StartLogging and
 * StopLogging manage the shared Trace listeners that every trace line here goes to.
 */
using System;
using System.Diagnostics;

using DirectX.Capture;

namespace RecorderPrototype.DeviceControl
{
	/// <summary>
	/// Holds only static factories and logging helpers; an instance carries no state.
	/// </summary>
	public class DvrGraphCreator
	{
		public DvrGraphCreator()
		{
		}

		/// <summary>
		/// Needs at least one video, one audio and one crossbar device, else it throws a
		/// RecorderException with a message naming the missing kind. The order of the checks below
		/// decides which graph wins when several cards match: with both USB TV Excel and Osprey210
		/// names present, the UsbTvExcelCaptureGraph is returned and the later checks never run.
		/// </summary>
		public static CaptureGraph CreateCaptureGraph(IntPtr previewWindow)
		{
			// The lists are read once here and reused by every card check below.
			DeviceInfo[] videoDevices = DirectShowUtils.GetVideoCaptureDeviceList();
			DeviceInfo[] audioDevices = DirectShowUtils.GetAudioCaptureDeviceList();
			DeviceInfo[] crossbarDevices = DirectShowUtils.GetCrossbarDeviceList();
						
			// A null list and an empty list are both treated as no device.
			if (videoDevices == null || videoDevices.Length == 0)
			{
				throw new RecorderException(unchecked((int)0x80004005), Messages.NoVideoDevice);
			}
			if (audioDevices == null || audioDevices.Length == 0)
			{
				throw new RecorderException(unchecked((int)0x80004005), Messages.NoAudioDevice);
			}
			if (crossbarDevices == null || crossbarDevices.Length == 0)
			{
				throw new RecorderException(unchecked((int)0x80004005), Messages.NoCrossbar);
			}

			
			// Look for supported devices.
			DeviceInfo possibleVideo = null;
			DeviceInfo possibleAudio = null;
			DeviceInfo possibleCrossbar = null;
			
			
			// Check for TV Excel usb card
			possibleVideo = DirectShowUtils.GetInstalledDevice(videoDevices, UsbTvExcelCaptureGraph.PossibleVideoDeviceNames);
			// Matches against this card class's audio name list. The FusionHdTv and internal
			// TvExcel checks below take the first audio device instead.
			possibleAudio = DirectShowUtils.GetInstalledDevice(audioDevices, UsbTvExcelCaptureGraph.PossibleAudioDeviceNames);
			possibleCrossbar = DirectShowUtils.GetInstalledDevice(crossbarDevices, UsbTvExcelCaptureGraph.PossibleCrossbarNames);
			// All three devices must match; otherwise the three variables are simply overwritten
			// by the next candidate's lookups.
			if (possibleVideo != null && possibleCrossbar != null && possibleAudio != null)
			{
				Trace.WriteLine("Using USB TV Excel");

				// This plain capture path passes false, while CreateTvCaptureGraph passes true for
				// the same class.
				UsbTvExcelCaptureGraph capture = new UsbTvExcelCaptureGraph(false);
				capture.PreviewWindow = previewWindow;

				capture.VideoCaptureDevice = possibleVideo.Name;
				capture.AudioCaptureDevice = possibleAudio.Name;
				capture.Crossbar = possibleCrossbar.Name;

				// Build runs only after the preview window and all three device names are
				// assigned.
				capture.Build();

				return capture;
			}
			
			// Check for Osprey 210 
			possibleVideo = DirectShowUtils.GetInstalledDevice(videoDevices, Osprey210CaptureGraph.PossibleVideoDeviceNames);
			possibleAudio = DirectShowUtils.GetInstalledDevice(audioDevices, Osprey210CaptureGraph.PossibleAudioDeviceNames);
			possibleCrossbar = DirectShowUtils.GetInstalledDevice(crossbarDevices, Osprey210CaptureGraph.PossibleCrossbarNames);
			if (possibleVideo != null && possibleCrossbar != null && possibleAudio != null)
			{
				Trace.WriteLine(String.Format("Using osprey 210, {0}.", possibleVideo.Name));

				Osprey210CaptureGraph capture = new Osprey210CaptureGraph();
				capture.PreviewWindow = previewWindow;

				capture.VideoCaptureDevice = possibleVideo.Name;
				capture.AudioCaptureDevice = possibleAudio.Name;
				capture.Crossbar = possibleCrossbar.Name;

				capture.Build();
				
				return capture;
			}
			
			
			// Check for FusionHDTV card.
			possibleVideo = DirectShowUtils.GetInstalledDevice(videoDevices, FusionHdTvCaptureGraph.PossibleVideoDeviceNames);
			possibleCrossbar = DirectShowUtils.GetInstalledDevice(crossbarDevices, FusionHdTvCaptureGraph.PossibleCrossbarNames);
			// The first audio device is taken without name matching. The length check above
			// guarantees it exists, so possibleAudio is never null in this branch.
			possibleAudio = audioDevices.Length > 0 ? audioDevices[0] : null;
			if (possibleVideo != null && possibleCrossbar != null && possibleAudio != null)
			{
				Trace.WriteLine("Using Fusion HDTV");


				// The same arguments, with true in place of false, are not used here;
				// CreateTvCaptureGraph builds TV graphs through other classes.
				FusionHdTvCaptureGraph capture = new FusionHdTvCaptureGraph(1, false);
				capture.PreviewWindow = previewWindow;

				capture.VideoCaptureDevice = possibleVideo.Name;
				capture.AudioCaptureDevice = possibleAudio.Name;
				capture.Crossbar = possibleCrossbar.Name;

				capture.Build();

				return capture;
			}
			
			// Check for the PVR-150 
			possibleVideo = DirectShowUtils.GetInstalledDevice(videoDevices, Pvr150CaptureGraph.PossibleVideoDeviceNames);
			possibleAudio = DirectShowUtils.GetInstalledDevice(audioDevices, Pvr150CaptureGraph.PossibleAudioDeviceNames);
			possibleCrossbar = DirectShowUtils.GetInstalledDevice(crossbarDevices, Pvr150CaptureGraph.PossibleCrossbarNames);
			if (possibleVideo != null && possibleCrossbar != null && possibleAudio != null)
			{
				Trace.WriteLine(String.Format("Using Hauppauge WinTV PVR-150 {0}", possibleVideo.Name));

				Pvr150CaptureGraph capture = new Pvr150CaptureGraph(1, false);
				capture.PreviewWindow = previewWindow;

				capture.VideoCaptureDevice = possibleVideo.Name;
				capture.AudioCaptureDevice = possibleAudio.Name;
				capture.Crossbar = possibleCrossbar.Name;

				capture.Build();
				return capture;
			}
			
			// Check for Internal TV Excel card
			possibleVideo = DirectShowUtils.GetInstalledDevice(videoDevices, TvExcelCaptureGraph.PossibleVideoDeviceNames);
			possibleCrossbar = DirectShowUtils.GetInstalledDevice(crossbarDevices, TvExcelCaptureGraph.PossibleCrossbarNames);
			// As with the FusionHdTv check, the first audio device is used rather than a name
			// match.
			possibleAudio = audioDevices.Length > 0 ? audioDevices[0] : null;
			if (possibleVideo != null && possibleCrossbar != null && possibleAudio != null)
			{
				Trace.WriteLine("Using Internal TV Excel");

				TvExcelCaptureGraph capture = new TvExcelCaptureGraph(false);
				capture.PreviewWindow = previewWindow;

				capture.VideoCaptureDevice = possibleVideo.Name;
				capture.AudioCaptureDevice = possibleAudio.Name;
				capture.Crossbar = possibleCrossbar.Name;

				capture.Build();

				return capture;
			}
			
			
			
			// Get the first of all found. 
			DeviceInfo devInfo = videoDevices[0] as DeviceInfo;
			// Reached only when no known card matched. Index 0 exists in all three lists because
			// of the emptiness checks at the top.
			DeviceInfo audioInfo = audioDevices[0] as DeviceInfo;
			DeviceInfo crossbarInfo = crossbarDevices[0] as DeviceInfo;

			Trace.WriteLine(String.Format("Using generic device with {0}, {1} and {2}", devInfo.Name, audioInfo.Name, crossbarInfo.Name));

			// Unlike the card branches, the preview window is assigned after the device names,
			// though still before Build.
			CaptureGraph generic = new CaptureGraph();
			generic.AudioCaptureDevice = audioInfo.Name;
			generic.VideoCaptureDevice = devInfo.Name;
			generic.Crossbar = crossbarInfo.Name;
			generic.PreviewWindow = previewWindow;

			generic.Build();

			return generic;
		}
		
		/// <summary>
		/// The extension is lowercased before lookup, so "clip.MPEG" yields ".mpeg" and gets an
		/// MpegConvertGraph. A name with no extension yields "", matches neither table, and ends in
		/// the RecorderException below.
		/// </summary>
		public static ConvertGraph CreateConvertGraph(
			long[] splitFrames,
			bool[] enabledSegments,
			string sourceFilename,
			string targetPath)
		{
			string extension = System.IO.Path.GetExtension(sourceFilename).ToLower();
			Trace.WriteLine(String.Format("Source file extension {0}", extension));

			// Array.IndexOf returns -1 when the extension is absent from the table.
			if (Array.IndexOf(AviExtension, extension) > -1)
			{
				AviConvertGraph avi = new AviConvertGraph(
					splitFrames,
					enabledSegments,
					sourceFilename,
					targetPath);
				avi.Build();
				return avi;
			}
			else if (Array.IndexOf(MpegExtension, extension) > -1)
			{
				MpegConvertGraph mpeg = new MpegConvertGraph(
					splitFrames,
					enabledSegments,
					sourceFilename,
					targetPath);
				mpeg.Build();
				return mpeg;
			}

			// The same formatted message is traced and then carried by the exception.
			Trace.WriteLine(String.Format(Messages.UnsupportedFileType, extension));
			throw new RecorderException(unchecked((int)0x80004005), String.Format(Messages.UnsupportedFileType, extension));
		}

		/// <summary>
		/// Entries are lowercase to match the lowercased extension; a ".divx" file goes through the
		/// AVI graph.
		/// </summary>
		static string[] AviExtension = {".avi", ".divx"};
		static string[] MpegExtension = {".mpg", ".mpeg", ".m2v", ".m1v", ".mpe"};



		/// <summary>
		/// Reads five device lists and requires a TV audio and a TV tuner device in addition to
		/// video and crossbar. The lists are not checked for emptiness. If no supported card is
		/// found, it throws rather than building a generic graph.
		/// </summary>
		public static TvCaptureGraph CreateTvCaptureGraph(IntPtr previewWindow)
		{
			/* 
				Collect devices.
			*/
			DeviceInfo[] videoDevices = DirectShowUtils.GetVideoCaptureDeviceList();
			DeviceInfo[] audioDevices = DirectShowUtils.GetAudioCaptureDeviceList();
			DeviceInfo[] crossbarDevices = DirectShowUtils.GetCrossbarDeviceList();
			DeviceInfo[] tvAudioDevices = DirectShowUtils.GetTvAudioDeviceList();
			DeviceInfo[] tvTunerDevices = DirectShowUtils.GetTvTunerDeviceList();

			/* 
				Locate supported cards.
			*/

			// check for usb capture device
			DeviceInfo possibleVideo = DirectShowUtils.GetInstalledDevice(videoDevices,
				UsbTvExcelCaptureGraph.PossibleVideoDeviceNames);
			DeviceInfo possibleAudio = DirectShowUtils.GetInstalledDevice(audioDevices,
				UsbTvExcelCaptureGraph.PossibleAudioDeviceNames);
			DeviceInfo possibleCrossbar = DirectShowUtils.GetInstalledDevice(crossbarDevices,
				UsbTvExcelCaptureGraph.PossibleCrossbarNames);
			DeviceInfo possibleTvAudio = DirectShowUtils.GetInstalledDevice(tvAudioDevices,
				UsbTvExcelCaptureGraph.PossibleTvAudioNames);
			DeviceInfo possibleTvTuner = DirectShowUtils.GetInstalledDevice(tvTunerDevices,
				UsbTvExcelCaptureGraph.PossibleTvTunerNames);
			
			// All five devices must match for the USB card.
			if (possibleVideo != null &&
				possibleCrossbar != null &&
				possibleAudio != null &&
				possibleTvAudio != null &&
				possibleTvTuner != null)
			{
				UsbTvExcelCaptureGraph capture = new UsbTvExcelCaptureGraph(true);
				capture.PreviewWindow = previewWindow;

				capture.VideoCaptureDevice = possibleVideo.Name;
				capture.AudioCaptureDevice = possibleAudio.Name;
				capture.Crossbar = possibleCrossbar.Name;
				capture.TvAudioDevice = possibleTvAudio.Name;
				capture.TvTunerDevice = possibleTvTuner.Name;

				capture.Build();

				return capture;
			}

			/* 
				Internal TV devices
			 */

			// Check for Internal TV Excel card
			possibleVideo = DirectShowUtils.GetInstalledDevice(videoDevices,
				TvExcelCaptureGraph.PossibleVideoDeviceNames);
			// The internal card takes the first audio device by position. This value also stays in
			// possibleAudio for the PVR-150 step below.
			possibleAudio = audioDevices[0];
			possibleCrossbar = DirectShowUtils.GetInstalledDevice(crossbarDevices,
				TvExcelCaptureGraph.PossibleCrossbarNames);
			possibleTvAudio = DirectShowUtils.GetInstalledDevice(tvAudioDevices,
				TvExcelCaptureGraph.PossibleTvAudioNames);
			possibleTvTuner = DirectShowUtils.GetInstalledDevice(tvTunerDevices,
				TvExcelCaptureGraph.PossibleTvTunerNames);

			if (possibleVideo != null &&
				possibleCrossbar != null &&
				possibleAudio != null &&
				possibleTvAudio != null &&
				possibleTvTuner != null)
			{
				TvExcelCaptureGraph capture = new TvExcelCaptureGraph(true);
				capture.PreviewWindow = previewWindow;

				capture.VideoCaptureDevice = possibleVideo.Name;
				capture.AudioCaptureDevice = possibleAudio.Name;
				capture.Crossbar = possibleCrossbar.Name;
				capture.TvAudioDevice = possibleTvAudio.Name;
				capture.TvTunerDevice = possibleTvTuner.Name;

				capture.Build();

				return capture;
			}

			/*
				Analog TV
			 */

			// PVR 150
			possibleVideo = DirectShowUtils.GetInstalledDevice(videoDevices,
				Pvr150CaptureGraph.PossibleVideoDeviceNames);
			possibleCrossbar = DirectShowUtils.GetInstalledDevice(crossbarDevices,
				Pvr150CaptureGraph.PossibleCrossbarNames);
			possibleTvAudio = DirectShowUtils.GetInstalledDevice(tvAudioDevices,
				Pvr150CaptureGraph.PossibleTvAudioNames);
			possibleTvTuner = DirectShowUtils.GetInstalledDevice(tvTunerDevices,
				Pvr150CaptureGraph.PossibleTvTunerNames);
			
			// Audio is not part of this test. The name assigned below is whatever possibleAudio
			// holds from the internal-card step, that is, the first audio device.
			if (possibleVideo != null &&
				possibleCrossbar != null &&
				possibleTvAudio != null &&
				possibleTvTuner != null)
			{
				Pvr150CaptureGraph capture = new Pvr150CaptureGraph(1, true);
				capture.PreviewWindow = previewWindow;

				capture.VideoCaptureDevice = possibleVideo.Name;
				capture.AudioCaptureDevice = possibleAudio.Name;
				capture.Crossbar = possibleCrossbar.Name;
				capture.TvAudioDevice = possibleTvAudio.Name;
				capture.TvTunerDevice = possibleTvTuner.Name;

				capture.Build();

				return capture;
			}

			// Reached when neither the USB, internal or PVR-150 devices are all present.
			throw new RecorderException(unchecked((int)0x80004005), "Could not create tv capture graph because no supported devices was found");
		}


		/// <summary>
		/// Adds one listener writing to the file and one writing to the console. AutoFlush makes
		/// each trace line reach both at once. Calling this twice adds duplicate listeners, so
		/// every line is written twice.
		/// </summary>
		public static void StartLogging(string filename)
		{
			TextWriterTraceListener writer = new TextWriterTraceListener(filename);
			Trace.Listeners.Add(writer);
			TextWriterTraceListener console = new TextWriterTraceListener(Console.Out);
			Trace.Listeners.Add(console);
			Trace.AutoFlush = true;
			
			Trace.WriteLine("Log started : " + DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString());
		}

		public static void StopLogging()
		{
			// Removes every listener, including the default listener and any added outside
			// StartLogging.
			Trace.Listeners.Clear();
		}
	}
}

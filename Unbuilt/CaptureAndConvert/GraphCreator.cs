/*
 * Builds the capture graph for a capture device by comparing the device's GraphType against four
 * DVB-T graph classes, and wraps the constructors of the two extraction graphs. Both device
 * methods first report a null device through DirectShowUtils.HandleRecorderException. They then
 * create and query a fresh OperatingSystemDetector and store it in the static
 * DirectShowUtils.osDetector, so it is in place before any graph constructor runs. Each match logs
 * a line to the device's DVRLog when it has one, or else to the global Logger. Every graph
 * returned has its PreviewWindow set to a zero handle.
 */
using CaptureAndConvert.Utilities;
using osDetector = CaptureAndConvert.Utilities.OperatingSystemDetector;
using CaptureAndConvert.Graphs;

namespace CaptureAndConvert
{
	public class GraphCreator
	{
		/// <summary>
		/// Returns null when GraphType is none of the four listed types. The test is exact Type
		/// equality, so a subclass of a listed graph type does not match. The checkPreset argument
		/// is not read here.
		/// </summary>
		public static CaptureGraph Create247CaptureGraph(CaptureDevice device, bool checkPreset)
		{
			if (device == null)
			{
				DirectShowUtils.HandleRecorderException(
					-2147024809,
					"Capture device has a NULL reference");
			}

			CaptureGraph graph=null;
			osDetector os = new osDetector();
			// ShowLogMsg is cleared before QueryForProperties runs, so the query already sees the
			// setting.
			os.ShowLogMsg = false;
			os.QueryForProperties();
			// The detector is held in a static field, so each call replaces the one stored by any
			// earlier call.
			DirectShowUtils.osDetector = os;
			if (device.GraphType == typeof(NovaT500DvbtCaptureGraph))
			{
				if (device.DVRLog != null)
				{
					device.DVRLog.WriteLine(string.Format("\r\n[T{0}] Create Nova-T-500DvbtCaptureGraph...", device.FriendlyID));
				}
				else
				{
					Utilities.Logger.Log(string.Format("\r\n[T{0}] Create Nova-T-500DvbtCaptureGraph...", device.FriendlyID));
				}
				graph = new NovaT500DvbtCaptureGraph(device);
			}
			else if (device.GraphType == typeof(NovaT500DvbtCaptureGraphNZ))
			{
				if (device.DVRLog != null)
				{
					device.DVRLog.WriteLine(string.Format("\r\n[T{0}] Create Nova-T-500DvbtCaptureGraphNZ...", device.FriendlyID));
				}
				else
				{
					Utilities.Logger.Log(string.Format("\r\n[T{0}] Create Nova-T-500DvbtCaptureGraphNZ...", device.FriendlyID));
				}
				graph = new NovaT500DvbtCaptureGraphNZ(device);
			}
			else if (device.GraphType == typeof (NovaTD500DvbtCaptureGraph))
			{
				if (device.DVRLog != null)
				{
					device.DVRLog.WriteLine(string.Format("\r\n[T{0}] Create Nova-TD-500DvbtCaptureGraph...", device.FriendlyID));
				}
				else
				{
					Utilities.Logger.Log(string.Format("\r\n[T{0}] Create Nova-TD-500DvbtCaptureGraph...", device.FriendlyID));
				}
				graph = new NovaTD500DvbtCaptureGraph(device);
			}
			else if (device.GraphType == typeof(NovaTD500DvbtCaptureGraphNZ))
			{
				if (device.DVRLog != null)
				{
					device.DVRLog.WriteLine(string.Format("\r\n[T{0}] Create Nova-TD-500DvbtCaptureGraphNZ...", device.FriendlyID));
				}
				else
				{
					Utilities.Logger.Log(string.Format("\r\n[T{0}] Create Nova-TD-500DvbtCaptureGraphNZ...", device.FriendlyID));
				}
				graph = new NovaTD500DvbtCaptureGraphNZ(device);
			}
			// Only a created graph gets the zero handle; when no type matched, null is returned as
			// it is.
			if (graph != null)
			{
				graph.PreviewWindow = new System.IntPtr(0);
			}
			return graph;
		}

		/// <summary>
		/// Same dispatch as Create247CaptureGraph with a different log line format. The four types
		/// are tested in another order, which does not change the result because each test is an
		/// exclusive equality check.
		/// </summary>
		public static CaptureGraph Create247TVScanGraph(CaptureDevice device, bool checkPreset)
		{
			if (device == null)
			{
				DirectShowUtils.HandleRecorderException(
					-2147024809,
					"Capture device has a NULL reference");
			}

			CaptureGraph graph = null;
			osDetector os = new osDetector();
			os.ShowLogMsg = false;
			os.QueryForProperties();
			DirectShowUtils.osDetector = os;
			if (device.GraphType == typeof(NovaT500DvbtCaptureGraph))
			{
				if (device.DVRLog != null)
				{
					device.DVRLog.WriteLine(string.Format("\r\nCreate Nova-T-500DvbtCaptureGraph [{0}].", device.FriendlyID));
				}
				else
				{
					Utilities.Logger.Log(string.Format("\r\nCreate Nova-T-500DvbtCaptureGraph [{0}].", device.FriendlyID));
				}
				graph = new NovaT500DvbtCaptureGraph(device);
			}
			else if (device.GraphType == typeof(NovaTD500DvbtCaptureGraph))
			{
				if (device.DVRLog != null)
				{
					device.DVRLog.WriteLine(string.Format("\r\nCreate Nova-TD-500DvbtCaptureGraph [{0}].", device.FriendlyID));
				}
				else
				{
					Utilities.Logger.Log(string.Format("\r\nCreate Nova-TD-500DvbtCaptureGraph [{0}].", device.FriendlyID));
				}
				graph = new NovaTD500DvbtCaptureGraph(device);
			}
			else if (device.GraphType == typeof(NovaT500DvbtCaptureGraphNZ))
			{
				if (device.DVRLog != null)
				{
					device.DVRLog.WriteLine(string.Format("\r\nCreate Nova-T-500DvbtCaptureGraphNZ [{0}].", device.FriendlyID));
				}
				else
				{
					Utilities.Logger.Log(string.Format("\r\nCreate Nova-T-500DvbtCaptureGraphNZ [{0}].", device.FriendlyID));
				}
				graph = new NovaT500DvbtCaptureGraphNZ(device);
			}
			else if (device.GraphType == typeof(NovaTD500DvbtCaptureGraphNZ))
			{
				if (device.DVRLog != null)
				{
					device.DVRLog.WriteLine(string.Format("\r\nCreate Nova-TD-500DvbtCaptureGraphNZ [{0}].", device.FriendlyID));
				}
				else
				{
					Utilities.Logger.Log(string.Format("\r\nCreate Nova-TD-500DvbtCaptureGraphNZ [{0}].", device.FriendlyID));
				}
				graph = new NovaTD500DvbtCaptureGraphNZ(device);
			}
			if (graph != null)
			{
				graph.PreviewWindow = new System.IntPtr(0);
			}
			return graph;
		}

		public static DVBSubtitleExtractGraph CreateDVBSubtitleExtractGraph(string sourceFileName, string targetFileName)
		{
			return new DVBSubtitleExtractGraph(sourceFileName, targetFileName);
		}

		/// <summary>
		/// The teletext graph is returned typed as DVBSubtitleExtractGraph, so callers need a cast
		/// to reach members that only DVBTeletextExtractGraph declares.
		/// </summary>
		public static DVBSubtitleExtractGraph CreateDVBTeletextExtractGraph(string sourceFileName, string targetFileName)
		{
			return new DVBTeletextExtractGraph(sourceFileName, targetFileName);
		}
	} // End of class
} // End of namespace CaptureAndConvert

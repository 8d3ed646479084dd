using System;
using System.ComponentModel;
using System.Threading;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Security.AccessControl;
using System.ServiceProcess;
using System.Windows.Forms;
using System.Xml;
using System.Xml.XPath;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	/// Class to present a common interface to a capture card which supports Analogue TV tuner.  
	/// </summary>
	public partial class AnalogueTvCaptureGraph : CaptureGraph
	{
		#region Constants

		/// <summary>
		/// HRESULT E_FAIL, the generic COM failure code passed to HandleRecorderException when a
		/// precondition fails.
		/// </summary>
		private const int E_FAIL = unchecked((int)0x80004005);

		protected int inputType;
        #endregion

		#region variables

		protected int channel; 
		protected int frequency;
        #endregion

		#region properties

		private bool isDisposed;

		public AnalogueTVParameter AnalogueTVParam
		{
			get{ return analogueTVParam; }
			set{ analogueTVParam = value; }
		}

		protected AnalogueTVParameter analogueTVParam;
		
		/// <summary>
		/// Get/Set current Analogue TV Frequency
		/// </summary>
		public int Frequency
		{
			get{ return frequency; }
			set
			{
				// The setter only stores and tunes when the tuner is the active video input; with
				// any other input the value is dropped silently and Frequency keeps its old value.
				if( videoInput == TunerInput.AnalogueTV )
				{
					frequency = value;
					SetFrequency(value);
				}
			}
		}

		public string LastTunedAnalogueChannel
		{
			// Returns the channel number as text; it reads 67 until something else assigns
			// channel.
			get{return Convert.ToString(channel);}
		}
		#endregion

		#region constructor

		/// <summary>
		/// Constructor - Creates a new AnalogueTvCaptureGraph object that wraps the capture and analog 
		/// TV tuner filters
		/// </summary>
		/// <param name="device">The device to build the graph on</param>
        /// <param name="videoPanelInput">the video input to select</param>
		public AnalogueTvCaptureGraph(CaptureDevice device, TunerInput videoPanelInput) : base(device, videoPanelInput)
		{
			// If any initialisation step throws, the partly built object is disposed before the
			// exception is rethrown, so no filters are left behind.
			try
            {
				isDisposed = false;

				inputType = 0;

				channel = 67; 
			}
			catch (Exception)
            {
                this.Dispose();
				throw;
			}
		}
		#endregion

		#region Analogue TV general functions

		public static bool HasAnalogueTvScannedOnce()
		{
			// A null, empty or "0" registry value counts as never scanned; any other value,
			// including non-numeric text, counts as scanned.
			string sValue = RegistryEditor.Instance().Read( Constants.REG_AnalogueTVScan );
			if( sValue != null && !sValue.Equals("0") && !sValue.Equals(String.Empty) )
				return true;
			return false;
		}
		#endregion

		/// <summary>
		/// Retrieves the tuner settings.
		/// </summary>
		public void GetTunerSettings()
		{
			GetTvTunerSettings();
		}
        /// <summary>
        /// Scans all available analogue TV channels.
        /// </summary>
        /// <param name="fullPathToFrequencyXmlFile">Path to the xml file containing frequency values</param>
		public override void ScanTunerServices(string fullPathToFrequencyXmlFile)
		{
			LnLog("AnalogueTvCaptureGraph::ScanTunerServices...");
			this.isScanningTv = true;

			// Both checks run before the thread starts. If HandleRecorderException throws,
			// isScanningTv has already been set to true.
			if( videoInput != TunerInput.AnalogueTV )
				HandleRecorderException(E_FAIL, "Not in Analogue TV preview mode.");

			if ( videoInput != TunerInput.AnalogueTV || audioInput != AudioInput.Tv )
				HandleRecorderException(E_FAIL, "Video input/audio input is not set to analogueTV.");

			numScannedChannel = 0;

			// A new scan thread is started only when none exists or the previous one is no longer
			// running, so a second call during a scan does not start another scan.
			if( tvScanningThread == null || !tvScanningThread.IsAlive )
			{
				tvScanningThread = ThreadFactory.CreateThread(new ParameterizedThreadStart(this.OnScanAllTVChannels));
				tvScanningThread.Name = "Analogue TV Channel Scanning Thread";
				// OnScanAllTVChannels receives null as its argument; the frequency file path
				// passed in is not forwarded here.
				tvScanningThread.Start(null);
                Log(string.Format("Started {0}", tvScanningThread.Name));
			}
		}
        /// <summary>
        /// Starts the analogue TV capture. 
        /// </summary>
        public override void StartCapture()
        {
            LnLog("AnalogueTvCaptureGraph::StartCapture...");
            Log(string.Format("Graph state: {0}", graphState.ToString()));

            // Capture needs a tuned channel. The HVR subclasses set isTunedToAChannel in their
            // constructors, so for them this check always passes.
            if (!isTunedToAChannel)
            {
                HandleRecorderException(E_FAIL, "Please select a analogue TV channel before starting to capture video.");
            }

            // A repeat call while capturing does nothing, so the base graph is never started
            // twice.
            if (isCapturing)
            {
                Log("Graph is capturing already. Return.");
                return;
            }

            base.StartCapture();

            LogLn("AnalogueTvCaptureGraph::StartCapture done.");
        }

        #region methods

        #region tuner functions

        /// <summary>
        /// Add Tv Tuner filter. Needs to override for each new capture card. 
        /// </summary>
		protected virtual void AddTvTuner()
		{
			// The filter is looked up on this capture device by the WDM TV tuner category.
			// Subclasses override this when a card exposes its tuner differently.
			System.Guid guid = DirectShowUtils.Instance().ConvertGuid( Constants.AM_KSCATEGORY_TVTUNER );

            // get a list of WDM TV tuners
            FilterInfo fInfo = captureDevice.GetFilterInfo(guid);

            pDShowFactory.AddAnalogueTvTuner(fInfo.Name, fInfo.DisplayName);
		}
		#endregion

		#region audio functions
		/// <summary>
		/// Add TV Audio filter. Needs to override for each new capture card. 
		/// </summary>
		protected virtual void AddTvAudio()
		{
			System.Guid guid = DirectShowUtils.Instance().ConvertGuid( Constants.AM_KSCATEGORY_TVAUDIO );

			// get a list of WDM TV Audios
            FilterInfo fInfo = captureDevice.GetFilterInfo(guid);
			pDShowFactory.AddAnalogueTvAudio(fInfo.Name, fInfo.DisplayName);
        }
		#endregion
        #region exception handlers

		/// <summary>
		/// Handle the exception when tuning TV signals in an asychronous way, this means don't throw the exception all the way
		/// to the capture component implementation, which will trace the exception stack and exit 
		/// application. 
		/// </summary>
		/// <param name="ex"></param>
		protected virtual void HandleTvScanFailure(Exception ex)
		{
			try
			{
				// Aborting raises ThreadAbortException in the target thread. When this runs on the
				// scan thread itself, the exception surfaces here and is filtered out below.
				tvScanningThread.Abort(); 
			}
			catch(Exception abortException)
			{
				// if any other exceptions other than ThreadAbortException found
				if( abortException.GetType() != typeof(ThreadAbortException) )
					OnFailure(new Exception("Could not abort analog tv scanning thread", abortException) );
			}
			finally
			{
				// The original scan failure is always reported, even when the abort itself failed.
				OnFailure(ex);
			}
		}
		#endregion
		#region TV Audio functions

		protected void SetTvAudioSettings()
		{
		}
		#endregion

		#region filter connections

		protected void ConnectTvFilters()
		{
			LnLog("ConnectTvFilters...");

            // Order matters: tuner to crossbar and tuner to TV audio first, then TV audio to
            // crossbar, so the audio path exists before it is routed into the crossbar.
            this.pDShowFactory.TryConnectTVTunerToCrossbar(false);
            this.pDShowFactory.TryConnectTVTunerToTVAudio(false);
			this.pDShowFactory.TryConnectTVAudioToCrossbar();

            LogLn("ConnectTvFilters done.");
		}
		#endregion

		#region AnalogueTVChannel.XML

		/// <summary>
		/// Create the header for incoming xml document
		/// </summary>
		/// <returns>The xml doc being created.</returns>
		protected XmlDocument CreateXmlDocHeader()
		{
			LnLog("CreateXmlDocHeader...");

			XmlDocument xmlDoc = new XmlDocument();

			// create a DTD and insert into xml doc before document root element
			string sDocTypeDef = " \r\n"
				+ "<!ELEMENT AnalogueChannel (Channel)+>\r\n"
				+ "<!ELEMENT Channel EMPTY>\r\n"
				+ "<!ATTLIST Channel Index CDATA #REQUIRED>\r\n"
				+ "<!ATTLIST Channel VideoFrequency CDATA #IMPLIED>\r\n"
				+ "<!ATTLIST Channel AudioFrequency CDATA #IMPLIED>";

			// The internal DTD requires one or more Channel elements, each with an Index
			// attribute. The name passed here must match the root element created below.
			XmlDocumentType pXMLDocType = xmlDoc.CreateDocumentType(Constants.XML_ANLG_ROOT_ELEMENT,null, null, sDocTypeDef);
			xmlDoc.InsertBefore(pXMLDocType,xmlDoc.DocumentElement);

			// create the document/root element
			XmlNode pRootNode =  xmlDoc.CreateElement( Constants.XML_ANLG_ROOT_ELEMENT );
			xmlDoc.AppendChild(pRootNode);

			Log("AnalogueTVChannel.xml header is created");
			LogLn("CreateXmlDocHeader DONE.");
			return xmlDoc;
		}

		/// <summary>
		/// Save scanned channel and frequency data into AnalogueTVChannel.xml
		/// </summary>
		/// <param name="pXMLDoc"></param>
		protected virtual void SaveChannelScanData(XmlDocument pXMLDoc)
		{
			LnLog("SaveChannelScanData...");

			// Any existing file is overwritten. A read-only flag is cleared first, because
			// FileInfo.Delete fails on read-only files.
			FileInfo pFileInfo = new FileInfo( pDShowFactory.DShowUtility.GetFullPathToAnalogueTVTuningXMLFile() );

			// if the file exists, delete it
			if( pFileInfo.Exists )
			{
				// check if the file is read only
				if( (pFileInfo.Attributes & FileAttributes.ReadOnly) != 0 )
				{
					pFileInfo.Attributes = FileAttributes.Archive;
				}
				pFileInfo.Delete();
			}

			// With a null encoding, XmlTextWriter writes UTF-8.
			XmlTextWriter pXMLWriter = new XmlTextWriter( pFileInfo.FullName, null );
			pXMLWriter.Formatting = Formatting.Indented;

			pXMLDoc.WriteContentTo(pXMLWriter);
			pXMLWriter.Flush();

			// Close is not in a finally block, so if WriteContentTo throws, the file handle stays
			// open until finalisation.
			pXMLWriter.Close();

			LogLn("SaveChannelScanData done.");
		}
        #endregion

        #region Crossbar specific methods

		/// <summary>
		/// Set crossbar routing according to selected video input.
		/// </summary>
		protected override void SetCrossbarRoute()
		{
			LnLog("SetCrossbarRoute...");

			Log( string.Format("video input: {0}", videoInput.ToString()) );
			// The audio input follows the video input: external inputs use the 3.5mm stereo jack
			// and the tuner uses TV audio. This must be set before the base method routes the
			// crossbar.
			switch( videoInput )
			{
				case TunerInput.Composite:
				case TunerInput.HDMI:
				case TunerInput.SVideo:
					audioInput = AudioInput.Stereo35mm;
					break;

				case TunerInput.AnalogueTV:
					audioInput = AudioInput.Tv;
					break;

				default:
					HandleRecorderException(E_FAIL, "Invalid video input found.");
					break;
			}

			base.SetCrossbarRoute();

			LogLn("SetCrossbarRoute done.");
		}
		#endregion
		#region Dispose

		/// <summary>
		/// Dispose all open filters and releases the object
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			LnLog("AnalogueTvCaptureGraph::Dispose...");

			// The isDisposed flag makes repeated Dispose calls pass on to the base only once,
			// while the state is still marked Disposed every time.
			if( isDisposed == false )
			{
				// Let the base class dispose its stuff
				base.Dispose(disposing);
			}

			isDisposed = true;
			graphState = GraphState.Disposed;
			LogLn("AnalogueTvCaptureGraph::Dispose done.");
		}
		#endregion

		#region events

		/// <summary>
		/// Tell the form showing progress how far the TV scanning process has got.
		/// </summary>
		protected virtual void OnCompleteScanATvChannel( bool isDigitalTvScan, int scannedFreq, int totalFreq, int numFoundChannel )
		{
			Int16 percent;
			// The percentage is rounded to the nearest integer, e.g. 37 of 120 frequencies gives
			// 30.83, reported as 31. If totalFreq is 0, the division gives NaN or Infinity and
			// Convert.ToInt16 throws.
			percent = Convert.ToInt16((double)scannedFreq / totalFreq * 100.0);
			
			if( isDigitalTvScan )	// digital TV scanning
				// Notify form of the digital tv scanning progress, wParam = percent
				OnEvent(DIGITALTV_SCANNING_PROGRESS, percent, 0); 
			else	// analogue TV scanning
				// Notify form of the analogue tv scanning progress, wParam = percent, lParam = total number of channel found
				OnEvent(ANALOGUE_SCANNING_PROGRESS, percent, numFoundChannel); 
		}
		#endregion
		#endregion
    }
}

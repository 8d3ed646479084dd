/*
 * Drives a capture graph whose source is either composite input or an analogue TV tuner, selected
 * by enableTv and videoInput. BuildCaptureGraph adds the crossbar, capture, encoder and converter
 * filters, adds and connects the tuner filters only in TV mode, and then applies format, audio
 * channel, crossbar, mux and tuner settings. SwitchPreviewModeTo stops the graph, adds or removes
 * the TV filters and re-routes the crossbar, while the Channel and Frequency setters retune only
 * in TV mode. A channel scan checks the TV preconditions and runs on its own thread, with progress
 * and failures reported through eventCallback and failureCallback. CreateXmlDocHeader and
 * SaveChannelScanData build and write the scan file at xmlFilePath.
 */
using System;
using System.Collections;
using System.Threading;
using System.Xml;
using DirectShowLib;
using System.IO;
using CaptureAndConvert.Utilities;
using osDetector = CaptureAndConvert.Utilities.OperatingSystemDetector;
using System.Diagnostics;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	/// TvCaptureGraph implements capture and preview of Tv stream.
	/// </summary>
	public partial class TvCaptureGraph : CaptureGraph
	{
		private bool isDisposed;
		// TV Input source: Composite, Svideo, or Tv Tuner(Apply only Analogue Tv)
		protected bool enableTv = false;
		protected int inputType = 0;
		
		protected int tuningSpace = 61;
		protected int channel = 67;
		protected int frequency;
		protected string channelName;
		/// <summary>
		/// Holds TvChannel objects; FindChannel, SaveChannels and LoadChannels all read or replace
		/// this list.
		/// </summary>
		protected ArrayList channels;
		protected IBaseFilter pTvAudio;
		//TV tuner filter instance and its object copy
		protected IBaseFilter pTvTuner = null;
		protected IAMTVTuner pAmTvTuner = null;
		//TV scan information
		protected XmlDocument xmlDoc;
		protected XmlNode xmlRootNode;
		protected string xmlFilePath;
		protected Thread analogueTvScanningThread = null;
		/// <summary>
		/// Reset to zero by the constructor and each time a scan is started.
		/// </summary>
		private int numScannedChannel = 0;

		////////////////////////////////////////////////////////////////////
		//Public property handlers.
		////////////////////////////////////////////////////////////////////
		public string Channel
		{
			get
			{
				return channelName;
			}
			// Does nothing when TV is disabled or when no channel has this exact name. Otherwise
			// the channel's frequency is stored and sent to the tuner before channelName changes,
			// so channelName only ever names a channel that was tuned.
			set
			{
				if (enableTv)
				{
					TvChannel c = FindChannel(value);
					if (c != null)
					{
						Trace.WriteLine("Setting to channel "+value);
						if (enableTv)
						{
							int newFrequency = c.Frequency;
							this.frequency = newFrequency;
							this.SetFrequency(newFrequency);
						}
						this.channelName = value;
					}
				}
			}
		}
		public int Frequency
		{
			get
			{
				return frequency;
			}
			// Ignored outside TV mode, so the getter keeps returning the last frequency set while
			// TV was enabled.
			set
			{
				if (enableTv)
				{
					this.frequency = value;
					this.SetFrequency(value);
				}
			}
		}
		////////////////////////////////////////////////////////////////////
		//Public Methods.
		////////////////////////////////////////////////////////////////////
		/// <summary>
		/// Constructor of CapureGraph.
		/// </summary>
		/// <param name="device">SystemDeviceDescriptor instance for DVR-MS video capture device.</param>
		public TvCaptureGraph(CaptureDevice device, bool enableTv) : base(device)
		{
			// On any exception the partly built object is disposed before the exception is
			// rethrown to the caller.
			try
			{
				isDisposed = false;
				numScannedChannel = 0;
				this.enableTv = enableTv;

				inputType = 0;
				tuningSpace = 61;
				channel = 67;
				channels = new ArrayList();

				pTvAudio = null;
				pTvTuner = null;
				pAmTvTuner = null;
				analogueTvScanningThread = null;

				// The scan file lives in the application's base directory, not in the working
				// directory.
				xmlFilePath = System.AppDomain.CurrentDomain.BaseDirectory
					+ Constants.XML_ANLG_INFO_FILE;

				// These two channels are present after construction until LoadChannels replaces
				// the list. Both use tuning space 61, the same value as the tuningSpace default.
				TvChannel c = new TvChannel("Ch7", 61, 182250000, 1,1,0);
				this.channels.Add(c);
				TvChannel c2 = new TvChannel("SBS", 61, 527250000, 1,1,0);
				this.channels.Add(c2);
			}
			catch
			{
				Dispose();
				throw;
			}
		}

		/// <summary>
		/// Builds a TvCaptureGraph.
		/// </summary>
		public override void BuildCaptureGraph()
		{
			// Make sure we're in the right state.
			if (graphState != GraphState.Init)
			{
				// A graph already past Init, for example one that has already been built, is
				// reported here instead of being built a second time.
				HandleRecorderException(-2147467259, Messages.InvalidBuildState);
			}
			Log("Building tv capture graph.");
			graphState = GraphState.Building;

			// Add preview filters
			AddCrossbar();
			AddVideoCapture();
			AddAudioCapture();
			AddAudioEncoder();

			AddColorSpaceConverter();

			// Tuner and TV audio filters exist only in TV mode; SwitchPreviewModeTo adds or
			// removes them later.
			if (enableTv)
			{
				AddTvTuner();

				AddTvAudio();
				ConnectTvFilters();
			}

			// Snapshots of the graph are saved after the filters are added, after the settings are
			// applied and after the mux is removed, which gives three files for comparing the
			// stages.
			DirectShowUtils.SaveGraphFile(pGraph, "tvcapture-1-added.grf");
			//
			// Set output format
			//
			SetCaptureTvFormat();

			// When the registry holds no value, "Line In" is used.
			string lineInOrMic = RegistryEditor.ReadAudioDeviceInputChannel();
			if (lineInOrMic == null)
			{
				lineInOrMic = "Line In";
			}
			SetAudioInputChannel(lineInOrMic);
			SetCrossbarRoute();
			// The mux and file writer are added only while the mux and tuner settings are applied.
			// They are removed again before the graph is marked CaptureGraphBuilt.
			AddMuxAndFileWriter();
			
			SetMuxSettings();

			//
			// Set Tv tuner properties
			//
			if (enableTv)
			{
				SetTvTunerSettings();
			}

			DirectShowUtils.SaveGraphFile(pGraph, "tvcapture-2-init.grf");
			RemoveMuxAndFileWriter();
			DirectShowUtils.SaveGraphFile(pGraph, "tvcapture-3-built.grf");

			graphState = GraphState.CaptureGraphBuilt;
			Log("TvCaptureGraph is built.\r\n");
		}
		/// <summary>
		/// Checks whether analogue tv channels have been tuned before.
		/// </summary>
		/// <returns>true if Analogue Tv has been tuned on older version of product</returns>
		public static bool HasAnalogueTvScannedOnce()
		{
			// Returns true for any stored value other than "0" and the empty string; for example,
			// "1" gives true and "0" gives false.
			string val = RegistryEditor.ReadAnalogueTvScanHistory();
			if (!val.Equals("0") &&
				!val.Equals(String.Empty))
			{
				return true;
			}
			return false;
		}
		public void GetTunerSettings()
		{
			this.GetTvTunerSettings();
		}
		/// <summary>
		/// File layout: a 32-bit channel count, then each channel's own Save output in list order.
		/// An existing file is overwritten.
		/// </summary>
		public void SaveChannels(string filename)
		{
			Log(string.Format("Saving TV channels to file {0}", filename));
			FileStream fs = new FileStream(filename, FileMode.Create);
			BinaryWriter w = new BinaryWriter(fs);
			w.Write(channels.Count);
			for (int i=0;i<channels.Count;i++)
			{
				(channels[i] as TvChannel).Save(w);
			}
			w.Close();
			fs.Close();
			Log("TV Channels saved.");
		}

		public void LoadChannels(string filename)
		{
			Log(string.Format("Loading TV channels from file {0}", filename));
			FileStream fs = new FileStream(filename, FileMode.Open);
			BinaryReader r = new BinaryReader(fs);
			// The list is cleared before reading, so a read failure partway through leaves only
			// the channels read so far. A count of zero or less loads none.
			channels.Clear();
			int i=r.ReadInt32();
			for (;i>0;i--)
			{
				TvChannel c = new TvChannel("", 0, 0, 0, 0, 0);
				c.Load(r);
				channels.Add(c);
			}
			r.Close();
			fs.Close();
			Log("TV Channels loaded.");
		}
		/// <summary>
		/// Searches all analogue tv channels and saves the result into the xml file
		/// </summary>
		public virtual void ScanAllAnalogueTvChannels()
		{
			// isScanningTv is set before the checks, so it is already true if a check reports an
			// error.
			isScanningTv = true;
			if (!this.enableTv)
			{
				Log("Not in Analogue TV mode");
				HandleRecorderException(-2147467259, "Not in Analogue TV preview mode.");
			}
			if (pAmTvTuner == null)
			{
				HandleRecorderException(-2147467259, "TV tuner filter has a NULL IAMTVTuner reference.");
			}
			// Both inputs must be Tv; a graph with TV video but a different audio input is refused
			// as well.
			if (videoInput != VideoInput.Tv ||
				audioInput != AudioInput.Tv)
			{
				Log("Video input/audio input is not set to analogueTV input");
				HandleRecorderException(-2147467259, "Not in Analogue TV preview mode.");
			}
			//
			// Ask TV Tuner interface 'pAmTvTuner' to search all analogue tv channels
			//
			this.StartScanAllAnalogueTvChannels();
		}

		public virtual void SwitchPreviewModeTo(VideoInput newVideoInput, bool followedByChannelScan)
		{
			Log(string.Format("Try to switch to {0}", Enum.GetName(typeof(VideoInput), newVideoInput)));
			// Asking for the current input returns at once, without stopping the graph.
			if (this.videoInput == newVideoInput)
			{
				Log(string.Format("Already in {0} mode, return", Enum.GetName(typeof(VideoInput), newVideoInput)));
				return;
			}
			// Stop current graph
			base.StopGraph();
			// Only Composite and Tv are handled. Any other input leaves the graph stopped by the
			// call above and graphState unchanged.
			if (newVideoInput == VideoInput.Composite)
			{
				this.RemoveTvFilters();
					
				// videoInput is set before SetCrossbarRoute because the override switches on it
				// and rejects inputs other than Composite and Tv.
				this.videoInput = VideoInput.Composite;
				this.audioInput = AudioInput.Stereo35mm;
					
				SetCrossbarRoute();
				this.enableTv = false;
			} 
			else if (newVideoInput ==VideoInput.Tv)
			{
				AddTvAudio();
				AddTvTuner();
				ConnectTvFilters();
				SetTvTunerSettings();

				GetTvTunerSettings();
				
				this.videoInput = VideoInput.Tv;
				this.audioInput = AudioInput.Tv;
					
				SetCrossbarRoute();
					
				this.enableTv = true;
			} 
			else 
			{
				Trace.Write(string.Format("Requested preview mode {0} is not supported", Enum.GetName(typeof(VideoInput), newVideoInput)));
				return;
			}
			// When a scan is to follow, the graph is left stopped here.
			if (!followedByChannelScan)
			{
				//
				// Run Graph
				//
				base.StartGraph();
			}
			graphState = GraphState.PreviewGraphBuilt;
			Log(string.Format("Preview mode is switched to '{0}'", Enum.GetName(typeof(VideoInput), newVideoInput)));
		}

		protected virtual void HandleTvScanFailure(Exception ex)
		{
			// The original exception is kept as the InnerException; the wrapper's message is
			// empty.
			ApplicationException re2 = new ApplicationException("", ex);
			
			if (this.failureCallback != null)
			{
				failureCallback(re2);
			}
			
			// A ThreadAbortException from Abort is ignored, which covers a call made on the
			// scanning thread itself. Any other failure, including a null scanning thread, is
			// reported through OnFailure.
			try
			{
				analogueTvScanningThread.Abort();
			}
			catch (Exception e2)
			{
				if (e2.GetType() != typeof(ThreadAbortException))
				{
					OnFailure(new ApplicationException("Could not abort analog tv scanning thread", e2));
				}
			}
		}
		protected void SetTvAudioSettings()
		{
		}
		/// <summary>
		/// Linear search by exact, case-sensitive name; the first match wins, and null means no
		/// match.
		/// </summary>
		protected TvChannel FindChannel(string name)
		{
			for (int i=0; i<channels.Count; i++)
			{
				TvChannel c = channels[i] as TvChannel;
				if (c.Name.Equals(name))
				{
					return c;
				}
			}
			return null;
		}
		protected void CreateXmlDocHeader()
		{
			// Each call discards the previous document and root node.
			this.xmlDoc = new XmlDocument();

			// The internal DTD says the AnalogueChannel element holds one or more empty Channel
			// elements. Each has a required Index and optional VideoFrequency and AudioFrequency
			// attributes.
			string internalSubset = " \r\n<!ELEMENT AnalogueChannel (Channel)+>\r\n<!ELEMENT Channel EMPTY>\r\n<!ATTLIST Channel Index CDATA #REQUIRED>\r\n<!ATTLIST Channel VideoFrequency CDATA #IMPLIED>\r\n<!ATTLIST Channel AudioFrequency CDATA #IMPLIED>";
			XmlDocumentType docType = this.xmlDoc.CreateDocumentType(Constants.XML_ANLG_ROOT_ELEMENT, null, null, internalSubset);
			// On a fresh document DocumentElement is null, so the doctype is appended and comes
			// before the root added below.
			this.xmlDoc.InsertBefore(docType, this.xmlDoc.DocumentElement);
			
			XmlElement root = this.xmlDoc.CreateElement(Constants.XML_ANLG_ROOT_ELEMENT);
			this.xmlRootNode = root;
			this.xmlDoc.AppendChild(root);
			Log("AnalogueTVChannel.xml header is created");
		}

		protected void SaveChannelScanData()
		{
			if (File.Exists(this.xmlFilePath))
			{
				try
				{
					// Attributes are reset to Archive before deleting, which clears a read-only
					// flag that would make File.Delete fail.
					File.SetAttributes(this.xmlFilePath, FileAttributes.Archive);
					File.Delete(this.xmlFilePath);
				}
				catch(System.IO.IOException ex)
				{
					// Only IOException is wrapped; other exceptions, such as access errors, pass
					// through unchanged.
					throw new ApplicationException("", ex);
				}
			}
			// A null encoding gives UTF-8 output.
			XmlTextWriter xmlWriter = new XmlTextWriter(this.xmlFilePath, null);
			xmlWriter.Formatting = System.Xml.Formatting.Indented;
			this.xmlDoc.WriteContentTo(xmlWriter);
			xmlWriter.Flush();
			xmlWriter.Close();
			Log("Analogue tv tuning information are saved into AnalogueTvChannel.xml");
		}
		protected override void SetCrossbarRoute()
		{
			// Pairs audio with video: Composite gets Stereo35mm audio and Tv gets Tv audio. SVideo
			// and DitigalTV are reported as invalid before the base routing runs.
			switch (this.videoInput)
			{
				case VideoInput.Composite:
					this.videoInput = VideoInput.Composite;
					audioInput = AudioInput.Stereo35mm;
					break;
				case VideoInput.Tv:
					this.videoInput = VideoInput.Tv;
					audioInput = AudioInput.Tv;
					break;
				default:
					HandleRecorderException(-2147467259, 
						"Invalid video input found.");
					break;
			}
			base.SetCrossbarRoute();
		}
		protected virtual void OnCompleteScanATvChannel(bool isDigitalTvScan, int scannedFreq, int totalFreq, int numFoundChannel)
		{
			// Percent done: scanning 30 of 120 frequencies gives 0.25 * 100 = 25, and
			// Convert.ToInt16 rounds to the nearest whole number, with halves going to even. A
			// totalFreq of zero gives infinity or NaN, which Convert.ToInt16 rejects with an
			// OverflowException.
			int scanningProgress = System.Convert.ToInt16((scannedFreq / (double)totalFreq) * 100);
			if (isDigitalTvScan)
			{
				//Update digital tv scanning progress...
				int eventCode = CaptureGraph.DIGITALTV_SCANNING_PROGRESS;
				if (this.eventCallback != null)
				{
					eventCallback(eventCode, scanningProgress, 0);
				}
			}
			else
			{
				//Update analogue tv scanning progress...
				int eventCode = CaptureGraph.ANALOGUE_SCANNING_PROGRESS;
				if (this.eventCallback != null)
				{
					// Analogue progress also passes the number of channels found so far; digital
					// progress passes 0.
					eventCallback(eventCode, scanningProgress, numFoundChannel);
				}
			}
		}
		private void StartScanAllAnalogueTvChannels()
		{
			graphState = GraphState.analogueTVScanGraphBuilt;
			this.pDSUtil.LogConnectedFiltersInfo2(this, pGraph);

			numScannedChannel = 0;
			// Start analogue tv scanning thread
			if (this.analogueTvScanningThread == null
				|| !this.analogueTvScanningThread.IsAlive)
			{
				// A new thread starts only when none exists or the last one has ended. While one
				// is alive, this call only resets the state and the count.
				Thread thr = new Thread(new ThreadStart(this.OnScanAllAnalogueTvChannels));
				analogueTvScanningThread = thr;
				thr.Name = "AnalogueTV Channel Scanning Thread";
				analogueTvScanningThread.Start();
				Log(string.Format("{0} starts", analogueTvScanningThread.Name));
			}
		}
	} // End of TvCaptureGraph class
} // End of namespace CaptureAndConvert.Graphs

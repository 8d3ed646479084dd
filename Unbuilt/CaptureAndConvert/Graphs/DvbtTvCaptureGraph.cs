/*
 * Builds and drives a DirectShow BDA graph for DVB-T reception: the capture graph variant is
 * picked from registry-stored record and subtitle settings, a separate scan graph serves channel
 * scanning, and capture start and stop also drive stream-buffer recording for dvr-ms output.
 * Channel scanning runs on a worker thread that paces itself on a ManualResetEvent, which the
 * service-changed handler signals after starting the service-information parser; the collected
 * DvbChannel is written out as XML. Build methods require the graph to be in the Created state and
 * leave it in CaptureGraphBuilt. The device subclasses at the end only add static name prefixes
 * and chain their disposal to this class.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Xml.Serialization;
using System.Diagnostics;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	#region DvbtTvCaptureGraph class
	public partial class DvbtTvCaptureGraph : CaptureGraph
	{
		#region static member fields

		public static string[] PossibleBDAReceiverNames = null;
		public static string[] PossibleBDASourceNames = null;
		public static string[] NeededFilterNames = null;
		public static FilterCategories NeededFilterCategories;
		#endregion

		#region protected member fields

		protected IBaseFilter				pAC3 = null;

		protected IBaseFilter				pBdaMpeg2TIF = null;
		protected IBaseFilter				pDvbtNetworkProvider = null;
		protected IBaseFilter				pDvbtTuner = null;
		protected IBaseFilter				pDvbtCapture = null;
		protected IBaseFilter				pInfiniteTeeVideo = null;
		protected IBaseFilter				pInfiniteTeeAudio = null;
		protected IBaseFilter				pInfiniteTeeAC3 = null;
		protected IBaseFilter				pMpeg2Demux = null;
		protected IBaseFilter				pMpeg2Demux2 = null;
		protected IBaseFilter				pMpeg2SectionTable = null;
		protected IBaseFilter				pMpeg2VideoAnalyzer = null;
		protected IStreamBufferSink			pStreamBufferSink = null;
		protected IBaseFilter				pSBSinkFilter = null;
		protected IStreamBufferRecordControl pSBRControl = null;
		protected IStreamBufferSource		pStreamBufferSource = null;
		protected IBaseFilter				pSBSourceFilter = null;
		protected IBaseFilter				pMpeg2PSIParser = null;
		protected IBaseFilter				pInfiniteTeeDvbSubtitle = null;
		protected IBaseFilter				pMpeg2DemuxForPSI = null;

		protected IDVBTuningSpace2			pDvbtTuningSpace = null;
		protected IConnectionPoint			pConnPrt = null;
		protected ITuner					pITuner = null;
		protected IMediaEventSink			pMES = null;
		protected IFileSinkFilter			pIDvbSubtitleFileSink = null;
		protected IBaseFilter				pDvbtTeletext2Srt;
		protected IBaseFilter				pDvbBitmapSub2Srt;
		protected IBaseFilter				pElecardMPEGMuxer = null;
		protected IBaseFilter				pElecardLATMDemuxer = null;
		protected IBaseFilter				pNullRenderer = null;
		protected IBaseFilter				pElecardVideoDecoder = null;
		protected IBaseFilter				pVideoRenderer = null;
		protected IBaseFilter				pLEADMPEG2TSMuxer = null;

		protected GuideDataEventListener	pGuideDataEvtListener = null;

		/// <summary>
		/// Created signaled by ScanDVBTChannels, set by OnServiceChanged and waited on by
		/// WaitForChannelScanToFinish, so scan steps advance only after the current channel's
		/// service change is seen.
		/// </summary>
		protected ManualResetEvent			pScanNextTvChannelEvent = null;
		protected Thread					digitalTvChannelScanThread = null;
		protected uint						adviseCookie = 0;			// connection callback cookie
		protected string					pTuningXmlFilePath = null;
		/// <summary>
		/// Passed as the bandwidth argument to every tuning attempt in ScanPSI.
		/// </summary>
		protected int						bandwidth = 7;
		protected int						channelNumber = 0;
		protected int						numScannedChannel = 0;
		protected bool						detectReceptionSignalByQuality = false;
		protected bool						isScanningEITEPG = false;
		protected long						startRecordingTimeTick = 0;
		protected long						stopRecordingTimeTick = 0;
		/// <summary>
		/// Default until DetermineRecordFormat runs; the CaptureFilename setter reads it, so a name
		/// set before the format is determined gets the .ts extension.
		/// </summary>
		protected DTTRecordFormat			recordFormat = DTTRecordFormat.ts;
		protected string					recordFileExt = ".ts";
		protected DVBSubtitleFormat			subtitleFormat = DVBSubtitleFormat.bitmap;
		/// <summary>
		/// Remains at its initial value throughout this class; nothing here assigns it.
		/// </summary>
		protected DVBTTeletextAction		teletextAction = DVBTTeletextAction.none;
		protected DVBServiceInformationParser pDvbSIParser = null;
		protected DVBServiceInformationParser pDvbSIParser2 = null;
		protected DvbChannel				pDvbChannel = null;
		/// <summary>
		/// flag indicates service changed event has been handled
		/// </summary>
		protected bool						isServiceChangedEventHandled = false;
		protected DvbtParameter				dvbtParam;
		protected bool						isCapturingHDChannel = false;
		private bool						isDisposed;
		#endregion

		#region construct/destruct
		#endregion

		#region public static fields

		public static int numberOfDvbtCardInUse = 0;

		#endregion

        #region properties
        /// <summary>
        /// A new three-entry array is built on every call, so callers may modify it freely.
        /// </summary>
        public override VideoInput [] AvailableVideoInputs
        {
            get
            {
                VideoInput [] videoInputs = new VideoInput[3];					
                videoInputs[0] = VideoInput.Composite;
                videoInputs[1] = VideoInput.Tv;
                videoInputs[2] = VideoInput.SVideo;
				
                return videoInputs;
            }
        }

        /// <summary>
        /// Same pattern as AvailableVideoInputs, with two entries.
        /// </summary>
        public override AudioInput[] AvailableAudioInputs
        {
            get
            {
                AudioInput [] audioInputs = new AudioInput[2];					
                audioInputs[0] = AudioInput.Stereo35mm;
                audioInputs[1] = AudioInput.Tv;
				
                return audioInputs;
            }
        }

		/// <summary>
		/// Only the setter is overridden. The extension is forced to match recordFormat: "show.mpg"
		/// becomes "show.dvr-ms" for dvrms and "show.ts" for both ts and tsRTIndex.
		/// </summary>
		public override string CaptureFilename
		{
			set
			{
				if(recordFormat == DTTRecordFormat.dvrms)
				{
					value = Path.ChangeExtension(value, ".dvr-ms");
				}
				else
				{
					value = Path.ChangeExtension(value, ".ts");
				}
				captureFilename = value;
			}
		}

		/// <summary>
		/// Local-time ticks (100 ns units) taken right after the graph, and for dvr-ms the
		/// stream-buffer recording, has started; zero until StartCapture runs.
		/// </summary>
		public long StartRecordingTimeTick
		{
			get {return startRecordingTimeTick;}
		}
		/// <summary>
		/// Taken after StopGraph returns in StopCapture.
		/// </summary>
		public long StopRecordingTimeTick
		{
			get {return stopRecordingTimeTick;}
		}

		public bool IsScanningEITEPG
		{
			get {return isScanningEITEPG;}
		}

		public DvbtParameter DvbTuningParam
		{
			set {dvbtParam = value;}
			get {return dvbtParam;}
		}

		public bool IsCapturingHDChannel
		{
			get {return isCapturingHDChannel;}
		}
		#endregion

		#region public methods
		/// <summary>
		/// 1. Build DVBT capture graph
		/// </summary>
		public override void BuildCaptureGraph()
		{
			// Record and subtitle formats are read from the registry before the switch because the
			// build methods and the CaptureFilename setter depend on them. ts and tsRTIndex share
			// one graph; they differ only in the file dumper SetTSFileName adds.
			LnLog(String.Format("Building {0}.", captureDevice.GraphTypeDescription));

			if(graphState != GraphState.Created)
				HandleRecorderException(unchecked((int)0x80004005), Messages.InvalidBuildState);

			graphState = GraphState.Building;

			if(dvbtParam == null)
				Log("Warning: DVB tuning parameters are not set (assuming capture defaults) !!");

			DetermineRecordFormat();
			DetermineSubtitleFormat();
			Log(string.Format("DVB subtitle format: {0}", Enum.GetName(typeof(DVBSubtitleFormat), subtitleFormat)));

			switch(recordFormat)
			{
				case DTTRecordFormat.dvrms:
					BuildDvrMsCaptureGraph();
					break;

				case DTTRecordFormat.ts:
					BuildTSCaptureGraph();
					break;

				case DTTRecordFormat.tsRTIndex:
					BuildTSCaptureGraph();
					break;
			}

			graphState = GraphState.CaptureGraphBuilt;
			CaptureDevice device = captureDevice as CaptureDevice;
			// The graph is saved under "<description>-built" only after the state has moved to
			// CaptureGraphBuilt.
			DirectShowUtils.SaveGraphFile(pGraph, String.Format("{0}-built", device.GraphTypeDescription), device.FriendlyID);
			Log(string.Format("{0} is built.\r\n", device.GraphTypeDescription));
		}

		/// <summary>
		/// Unlike BuildCaptureGraph, this path reads no registry format and always adds the
		/// subtitle tee and a video renderer; the initial tune request is submitted last, once
		/// every filter is in place.
		/// </summary>
		public override void BuildTvScanGraph()
		{
			if(graphState != GraphState.Created)
				HandleRecorderException(unchecked((int)0x80004005), Messages.InvalidBuildState);

			graphState = GraphState.Building;

			InitDVBTTuningSpace();
			AddNetworkProvider();
			AddDvbtTuner();			
			AddDvbtTSCapture();
			AddMpeg2Demux();
			AddBdaMpeg2TIF();			
			AddMpeg2SectionsAndTables();
			AddInfiniteTee(InfiniteTeeType.subtitle);
			ConnectToVideoRenderer();
			SubmitInitTuneRequest();

			graphState = GraphState.CaptureGraphBuilt;
		}

		/// <summary>
		/// Scan all DVB channels and creates XML formatted DVB tuning file
		/// </summary>
		public virtual void ScanDVBTChannels()
		{
			// Resets per-scan state; the event starts signaled so the first wait on it returns at
			// once.
			LnLog("ScanDVBTChannels...");
			numScannedChannel = 0;
			isScanningTv = true;
			pScanNextTvChannelEvent = new ManualResetEvent(true);

			try
			{
				// The COM callback connection must exist before the scan thread starts, because
				// the service-changed notifications that pace the scan come through it; if it
				// fails, no thread is started.
				CreateCOMCallbackConnection();
			}
			catch(Exception ex)
			{
				Log(string.Format("Encountered an exception during creating COM callback connection.\r\n{0}", ex.Message));
				return;
			}

			ScanAllDVBTChannels();
		}

		public override void StartCapture()
		{
			base.LnLog("StartCapture...");
			// For dvr-ms the graph must be running before the stream-buffer recording is started.
			base.StartGraph();

			if(recordFormat == DTTRecordFormat.dvrms)
			{
				try
				{
					StartSBERecord();
				}
				catch(Exception ex)
				{
					Log(String.Format("Encountered an exception in StartSBERecord\r\n{0}", ex.ToString()));
				}
			}

			// Recording-start time is stamped even when StartSBERecord failed, since that
			// exception is only logged.
			startRecordingTimeTick = DateTime.Now.Ticks;
			DateTime dtNow = DateTime.Now;
			Log(String.Format("Started recording at {0}", dtNow.ToLongTimeString() + ", " + dtNow.ToShortDateString())); 

			// check file size after 5 seconds
			if(recordFormat == DTTRecordFormat.dvrms)
			{
				try
				{
					Thread t = Thread.CurrentThread;
					// Blocks the calling thread for five seconds. DivRem returns the whole
					// kilobytes, so a 5000-byte file gives 4, which is below 6: capture is stopped
					// and the method returns without marking the graph as capturing. A 7000-byte
					// file gives 6 and passes.
					Thread.Sleep(5000);
					FileInfo fi = new FileInfo(CaptureFilename);
					long size;
					if(Math.DivRem(fi.Length, 1024, out size) < 6)
					{
						long len = fi.Length;
						LogLn(String.Format("*** Detected 6k file !!! *** [{0} bytes]\r\n", len.ToString()));
						StopCapture();
						return;
					}
				}
				catch(Exception ex)
				{
					Log(string.Format("Encountered an exception in verifying 6k file\r\n{0}", ex.ToString()));
				}
			}

			isCapturing    = true;
			graphState = GraphState.Capturing;

			LogLn("StartCapture done.");
		}

		public void PrepareSBE()
		{
			ConfigStreamBufferSink(false);
		}

		public override void StartDVBTCaptureGraph()
		{
			try
			{
				LnLog("StartDVBTCaptureGraph...");
				graphState = GraphState.CaptureGraphBuilt;
				pDSUtil.LogConnectedFiltersInfo2(this, pGraph);
				// The graph is started first; the Run worker is then started and awaited so that
				// this method returns only after Run signals startPreviewEvent.
				base.StartGraph();
				Log("graph is running.");
				isCapturing = false;
				isScanningEITEPG = false;
				graphState = GraphState.Running;

				try
				{
					// we can reset doRun to false to make the worker thread run once.
					bool ret = startPreviewEvent.Reset();

					if(!ret)
						Log("Could not set startPreviewEvent to nonsignaled");

					// A new Run thread is started unless the existing one reports exactly the
					// Running state.
					if(runThread == null || runThread.ThreadState != System.Threading.ThreadState.Running)
					{
						runThread = new Thread(new ThreadStart(Run));
						runThread.Start();
					}

					// wait after startPreviewEvent is signaled by Run()
					ret = startPreviewEvent.WaitOne();

					if(!ret)
						Log("startPreviewEvent didn't receive signal");
				}
				finally
				{
					// The event is closed and cleared whatever happened, so it must be recreated
					// before this method can run again.
					startPreviewEvent.Close();
					startPreviewEvent = null;
				}
			}
			catch(Exception ex)
			{
				Log(string.Format("Encountered an exception in StartDVBTCaptureGraph.\r\n{0}", ex.ToString()));
				// The exception is logged and then rethrown unchanged to the caller.
				throw;
			}
		}

		/// <summary>
		/// This method can be overriden
		/// </summary>
		public override void StopCapture()
		{		
			LnLog("StopCapture...");

			if(recordFormat == DTTRecordFormat.dvrms)
			{
				try
				{
					// The stream-buffer recording is stopped before the graph itself, while its
					// filters are still running.
					StopSBERecord();
				}
				catch(Exception ex)
				{
					Log(String.Format("Encountered an exception in StopCapture\r\n{0}", ex.ToString()));
				}
			}

			base.StopGraph();
			// The stop time is stamped after StopGraph even if StopSBERecord failed.
			stopRecordingTimeTick = DateTime.Now.Ticks;
			DateTime dtNow = DateTime.Now;
			Log(String.Format("Stopped recording at {0}", dtNow.ToLongTimeString() + ", " + dtNow.ToShortDateString())); 

			LogLn("StopCapture done.");	
		}

		public virtual void StopEIGEPGScan()
		{
			LnLog("StopEIGEPGScan...");

			// The secondary SI parser is disposed before the graph stops so that it cannot read
			// from a stopping graph.
			if(pDvbSIParser2 != null)
			{
				pDvbSIParser2.Dispose();
				pDvbSIParser2 = null;
			}

			base.StopGraph();
			LogLn("StopEIGEPGScan done.");	
		}

		public void SetTSFileName()
		{
			LnLog("SetTSFileName...");

			Log(string.Format("Current capture file name = [{0}].", captureFilename));

			// The graph must be stopped before a file writer can be added. captureFilename itself
			// keeps its extension; only the derived .ts name goes to the writer, and for dvr-ms
			// neither branch adds one.
			base.StopGraph();
			string tsFileName = Path.ChangeExtension(captureFilename, ".ts");
			Log(string.Format("Setting .ts file [{0}].", tsFileName));

			if(recordFormat == DTTRecordFormat.ts)
				AddFileDumper(tsFileName);
			else if(recordFormat == DTTRecordFormat.tsRTIndex)
				AddFileDumper2(tsFileName);
			
			LogLn("SetTSFileName done.");
		}
		#endregion

		#region protected methods
		/// <summary>
		/// Same filter sequence as the scan graph up to the section and table filters; subtitles
		/// are turned off so that ConnectTSCaptureGraph2 wires no subtitle branch.
		/// </summary>
		protected virtual void BuildTSCaptureGraph2()
		{
			LnLog("BuildTSCaptureGraph2...");
			InitDVBTTuningSpace();
			AddNetworkProvider();
			AddDvbtTuner();			
			AddDvbtTSCapture();
			AddMpeg2Demux();
			AddBdaMpeg2TIF();			
			AddMpeg2SectionsAndTables();
			subtitleFormat = DVBSubtitleFormat.none;
			ConnectTSCaptureGraph2();
			SubmitInitTuneRequest();
			LogLn("BuildTSCaptureGraph2 done.");
		}

		protected virtual void BuildTSCaptureGraph3()
		{
			LnLog("BuildTSCaptureGraph3...");
			InitDVBTTuningSpace();
			AddNetworkProvider();
			AddDvbtTuner();			
			AddDvbtTSCapture();
			AddMpeg2Demux();
			AddBdaMpeg2TIF();			
			AddMpeg2SectionsAndTables();
			AddElecardMPEGMuxer();
			// captureFilename is rewritten to .ts, and the writer and its sink configuration
			// receive that same path, so later reads of the name match the file on disk.
			string tsFileName = Path.ChangeExtension(captureFilename, ".ts");
			captureFilename = tsFileName;
			AddFileDumper2(tsFileName);
			pDSUtil.ConfigureElecardSinkFilter(pFileWriter, captureDevice.FriendlyID, tsFileName);
			subtitleFormat = DVBSubtitleFormat.none;
			ConnectTSCaptureGraph5();
			SubmitInitTuneRequest();
			LogLn("BuildTSCaptureGraph3 done.");
		}		

		protected virtual void BuildTSCaptureGraph4()
		{
			LnLog("BuildTSCaptureGraph4...");
			InitDVBTTuningSpace();
			AddNetworkProvider();
			AddDvbtTuner();			
			AddDvbtTSCapture();
			AddMpeg2Demux();
			AddBdaMpeg2TIF();			
			AddMpeg2SectionsAndTables();
			AddElecardMPEGMuxer();
			AddElecardLATMDemuxer();
			// Only the extension changes here; no file writer is added in this variant, and
			// subtitleFormat is left as it was.
			captureFilename = Path.ChangeExtension(captureFilename, ".ts");
			AddNullRenderer();
			ConnectTSCaptureGraph4();
			SubmitInitTuneRequest();
			LogLn("BuildTSCaptureGraph4 done.");
		}
		
		protected virtual void BuildTSCaptureGraph5()
		{
			LnLog("BuildTSCaptureGraph5...");
			InitDVBTTuningSpace();
			AddNetworkProvider();
			AddDvbtTuner();			
			AddDvbtTSCapture();
			AddMpeg2Demux();
			AddBdaMpeg2TIF();			
			AddMpeg2SectionsAndTables();
			subtitleFormat = DVBSubtitleFormat.none;
			// Same as BuildTSCaptureGraph2 apart from the final connect step,
			// ConnectTSCaptureGraph7.
			ConnectTSCaptureGraph7();
			SubmitInitTuneRequest();
			LogLn("BuildTSCaptureGraph5 done.");
		}

		protected virtual void BuildDvrMsCaptureGraph2()
		{
			LnLog("Building DVR-MS capture graph (dump DVB-T teletext data)...");

			// The country code the code marks as New Zealand is refused outright;
			// DetermineRecordFormat likewise defaults that country to ts.
			if(captureDevice.DvrCultureInfo.CountryCode == 64)  // NZ
				HandleRecorderException(unchecked((int)0x80004002), "Could not build dvr-ms capture graph in New Zealand.");
			else
			{
				InitDVBTTuningSpace();
				AddNetworkProvider();
				AddDvbtTuner();			
				AddDvbtTSCapture();
				AddMpeg2Demux();
				AddBdaMpeg2TIF();			
				AddMpeg2SectionsAndTables();
				AddStreamBufferSink();
				AddMpeg2VideoAnalyzer();
				// The tee is added only when a subtitle branch will be connected; the none case
				// uses ConnectDvrMsCaptureStream2, which gets no tee.
				if(subtitleFormat != DVBSubtitleFormat.none)
					AddInfiniteTee(InfiniteTeeType.subtitle);

				switch(subtitleFormat)
				{
					case DVBSubtitleFormat.none:
						ConnectDvrMsCaptureStream2();
						break;

					case DVBSubtitleFormat.bitmap:
						// don't set file name here
						AddFileDumper("");
						ConnectDvrMsCaptureStream4();
						break;

					case DVBSubtitleFormat.teletext:
					default:
						ConnectDvrMsCaptureStream();
						break;
				}
				SubmitInitTuneRequest();
			}
		}

		protected virtual void HandleTvScanFailure(Exception ex)
		{
			LnLog("HandleTvScanFailure...");

			Log(String.Format("Exception: {0}", ex.ToString()));
			// Cleanup order: stop the graph, clear the scan flag, dispose the SI parser, then the
			// callback connection.
			base.StopGraph();
			isScanningTv = false;

			if(pDvbSIParser != null)
			{
				pDvbSIParser.Dispose();
				pDvbSIParser = null;
			}

			try
			{
				DisposeCOMCallbackConnection();
			}
			catch(RecorderException ex2)
			{
				// If the callback connection cannot be released, only that error is reported and
				// the method returns, skipping failureCallback and the thread abort below.
				OnFailure(new ApplicationException("", ex2));
				return;
			}

			// The original scan exception is wrapped with an empty message and handed to
			// failureCallback when one is registered.
			ApplicationException appEx = new ApplicationException("", ex);

			if(this.failureCallback != null)
				failureCallback(appEx);

			try
			{
				if(digitalTvChannelScanThread != null)
					digitalTvChannelScanThread.Abort();
			}
			catch(Exception ex3)
			{
				// When this runs on the scan thread itself, Abort raises ThreadAbortException
				// right here. The type check keeps it from being reported, and the runtime
				// re-raises it when the catch ends, so the closing log line is not reached.
				if(typeof(ThreadAbortException) != ex3.GetType())
				{
					Log("Could not abort digital tv scan thread");
					OnFailure(new ApplicationException("Could not abort DvbtTvCaptureGraph digital tv scanning thread", ex3));
				}
			}

			LogLn("HandleTvScanFailure done.");
		}

		protected void DetermineRecordFormat()
		{
			LnLog("Determine record format...");

			// Missing key: the New Zealand code gets ts, every other country dvr-ms. "ts" in any
			// case, e.g. "Ts", gives ts; any other stored value gives dvr-ms.
			string strFormat = RegistryEditor.ReadRegistryValue(Constants.REG_RECORD_FORMAT);

			if(strFormat == null)
			{
				Log(string.Format("Could not find registry key: {0}", Constants.REG_RECORD_FORMAT));

				if(captureDevice.DvrCultureInfo.CountryCode == 64)  // NZ
				{
					recordFormat  = DTTRecordFormat.ts;
					recordFileExt = ".ts";
				}
				else
				{
					recordFormat  = DTTRecordFormat.dvrms;
					recordFileExt = ".dvr-ms";
				}
			}
			else if(strFormat.ToUpper().Equals("TS"))
			{
				recordFormat  = DTTRecordFormat.ts;
				recordFileExt = ".ts";
			}			
			else
			{
				recordFormat  = DTTRecordFormat.dvrms;
				recordFileExt = ".dvr-ms";
			}

			if(recordFormat == DTTRecordFormat.ts)
			{
				string strRTIndexing = RegistryEditor.ReadRegistryValue(Constants.REG_TS_RT_INDEXING);

				// Real-time indexing applies only to ts and needs exactly "1" after trimming;
				// recordFileExt stays ".ts".
				if(strRTIndexing != null  &&  strRTIndexing.Trim().Equals("1"))
				{
					LnLog("Real time indexing is on.");
					recordFormat = DTTRecordFormat.tsRTIndex;
				}
			}

			Log(string.Format("{0} is chosen. File ext = {1}", Enum.GetName(typeof(DTTRecordFormat), recordFormat), recordFileExt));
		}

		protected void DetermineSubtitleFormat()
		{
			LnLog("DetermineSubtitleFormat...");

			// check global level switch
			string strSubtitleEnable = RegistryEditor.ReadRegistryValue(Constants.REG_SubtitleEnable);
			// The global switch wins over the per-tuner one. Both must equal "0" exactly; no
			// trimming is done. This method only ever sets none, otherwise leaving the current
			// format (initially bitmap).
			if(strSubtitleEnable != null  &&  strSubtitleEnable.Equals("0"))
			{
				Log("Subtitle is disabled on global level");
				subtitleFormat = DVBSubtitleFormat.none;
				return;
			}

			// check tuner level switch
			string strSubtitleEnable2 = RegistryEditor.ReadRegistryValueByTuner(captureDevice.FriendlyID, Constants.REG_SubtitleEnable);
			if(strSubtitleEnable2 != null  &&  strSubtitleEnable2.Equals("0"))
			{
				Log("Subtitle is disabled on tuner level");
				subtitleFormat = DVBSubtitleFormat.none;
				return;
			}
		}

		/// <summary>
		/// Empty in this class; the build methods call it between adding the network provider and
		/// the TS capture filter.
		/// </summary>
		protected virtual void AddDvbtTuner(){}

		protected virtual void AddDvbtTSCapture(){}

		protected void OnServiceChanged()
		{
			LogLn("SERVICE_CHANGED_EVT");

			// Only the first service-changed event starts the SI parser and releases the scan
			// thread; later events only log the current channel number.
			if(!isServiceChangedEventHandled)
			{
				isServiceChangedEventHandled = true;

				if(pDvbSIParser == null)
					HandleTvScanFailure(new RecorderException(unchecked((int)0x80004002), "pDvbSIParser interface has a NULL reference"));
				else
				{
					pDvbSIParser.Start();

					// Releases a scan thread blocked in WaitForChannelScanToFinish.
					bool ret = pScanNextTvChannelEvent.Set();

					if(!ret)
						Log("Could not set pScanNextTvChannelEvent to signaled");
				}
			}
			else
			{
				Log(string.Format("SERVICE_CHANGED_EVT was processed for current channel number: {0}", channelNumber));
			}
		}

		#region XML serialization
		/// <summary>
		/// Saves the whole DVB channel scan result to XML formatted file
		/// </summary>
		protected void SaveChannelScanData()
		{
			LnLog("SaveChannelScanData...");

			TextWriter xmlTw = null;

			try
			{
				// see if this file exists
				if(File.Exists(pTuningXmlFilePath))
				{
					// make it a normal file before deleting, see
					// http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpref/html/frlrfSYSTEMIOFILEATTRIBUTESCLASSTOPIC.asp
					File.SetAttributes(pTuningXmlFilePath, FileAttributes.Archive);

					// Now that we know that the file exists delete it
					File.Delete(pTuningXmlFilePath);
				}

				// xml serialize the objects to a file
				XmlSerializer ser = new XmlSerializer(typeof(DvbChannel));

				// CreateNew relies on the delete above; if the file still exists it throws, and
				// the exception is only logged.
				xmlTw = new StreamWriter(new FileStream(pTuningXmlFilePath, FileMode.CreateNew, FileAccess.Write, FileShare.None));
				ser.Serialize(xmlTw, pDvbChannel);
			}
			catch(Exception ex)
			{
				Log(string.Format("Encountered an exception during print DVB-T tuning data.\r\n{0}", ex.ToString()));
			}
			finally
			{
				if(xmlTw != null)
					xmlTw.Close();

				LogLn("SaveChannelScanData done.");
			}
		}
		#endregion
		#endregion

		#region private methods

		protected void ScanAllDVBTChannels()
		{
			// A second call while the scan thread is alive does nothing, so at most one scan
			// thread runs.
			if(digitalTvChannelScanThread == null || !digitalTvChannelScanThread.IsAlive)
			{
				// create a new thread to scan the channels
				digitalTvChannelScanThread = new Thread(new ThreadStart(OnScanAllDVBTChannels));
				digitalTvChannelScanThread.Name = "DVBT Channel Scan Thread";
				digitalTvChannelScanThread.Start();
				Log(string.Format("{0} starts", digitalTvChannelScanThread.Name));
			}
		}

		/// <summary>
		/// Waits till scanning has finished for the current stream, 15 second timeout value
		/// </summary>
		/// <returns></returns>
		protected bool WaitForChannelScanToFinish()
		{
			// A signaled ManualResetEvent stays signaled until reset, so once set every wait
			// returns true at once; otherwise this gives up after 15000 ms.
			if(!pScanNextTvChannelEvent.WaitOne(15000, false))
			{
				Log("pScanNextTvChannelEvent times out, return false");
				return false;
			}

			Log("pScanNextTvChannelEvent received signal, return true");
			return true;
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="rawString"></param>
		/// <returns></returns>
		protected string RemoveControlCharacters(string rawString)
		{
			try
			{
				LnLog("RemoveControlCharacters...");
				Log(String.Format("rawString: {0}", rawString));
				// http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpgenref/html/cpconcharactersthatrequireescapes.asp
				return Regex.Replace(rawString, @"[^\u0020-\u007E]", ""); 
			}
			catch(Exception ex)
			{
				Log(String.Format("Encountered an exception in RemoveControlCharacters.\r\n{0}", ex.ToString()));
				return "";
			}
		}

		protected ushort ScanPSI(int frequency, int sid)
		{
			LnLog("Start to ScanPSI...");

			// first set some parameters	
			int freqDelta = 125;  // KHz

			CaptureDevice	device = captureDevice;
			if(device.DvrCultureInfo.CountryCode == 61) // 61: AU
			{
				Log("Scan PSI in Australia.");
			}
			else if(device.DvrCultureInfo.CountryCode == 44) // 44: GB
			{
				freqDelta = 167;
				Log("Scan PSI in United Kingdom.");
			}
			else if(device.DvrCultureInfo.CountryCode == 64) // 64: NZ
			{
				freqDelta = 0;
				Log("Scan PSI in New Zealand.");
			}

			int hr = unchecked((int)0x80004005); // E_FAIL
			int tryCount = 0;
			LogLn(String.Format("Scanning on frequency: {0} ...", frequency));
			Thread t = Thread.CurrentThread;
			// The calling thread waits three seconds before the graph is started.
			Thread.Sleep(3000);
			Log("Sleeped for 3 seconds.");

			base.StartGraph();
			ushort pmtPid = 0;
			ushort rtnVal = 0;
			// Up to three tries: the given frequency, then one step down, then one step up from
			// the given frequency. With 125 and 500000 that is 500000, 499875,
			// 500125.
			for (int scanStage = 0; scanStage < 3; ++scanStage)
			{
				if (scanStage == 1)
				{
					Trace.Write(string.Format("# Nothing found on {0} KHz. - {1} KHz,  ", frequency, freqDelta));
					frequency -= freqDelta;
				}
				else if (scanStage == 2)
				{
					Trace.Write(string.Format("# Nothing found on {0} KHz. + {1} KHz,  ", frequency, freqDelta));
					// frequency was already lowered in stage 1, so 2 * delta lands one step above
					// the original: with 167 and 500000 the tries are 500000, 499833 and 500167.
					frequency += 2 * freqDelta;
				}

				try
				{
					tryCount++;
					// pmtPid is still 0 on every call, because it is assigned only just before the
					// loop ends; tryCount numbers the attempts 1 to 3.
					hr = ScanOneDigitalTvChannel2(pmtPid, frequency, bandwidth, tryCount);
				}
				catch(Exception)
				{
					base.HandleRecorderException(hr, "Encountered an exception in locking reception.");
					rtnVal = 0;
					// A tuning exception ends the scan at once with PMT PID 0.
					return rtnVal;
				}

				// Zero means the lock succeeded; only then is the PMT PID looked up for the given
				// service id. Other failure codes besides E_FAIL move to the next stage without a
				// log line.
				if(hr == 0)
				{
					pmtPid = GetProgramInfo((ushort)sid);
					break;
				}
				else if(hr == unchecked((int)0x80004005)) // E_FAIL
					Log("Error locking channel.");
			}

			base.StopGraph();
			LogLn(String.Format("ScanPSI done. found PMT PID: {0}", pmtPid));
			return pmtPid;
		}
		#endregion
	}
	#endregion

	/// <summary>
	/// Nova-DT DVB-T card
	/// </summary>
	public class NovaT500DvbtCaptureGraph : DvbtTvCaptureGraph
	{
		/// <summary>
		/// Runs once before the type's first use and fills the receiver and source prefix arrays,
		/// one entry each; the note above requires the two arrays to keep matching order.
		/// </summary>
		static NovaT500DvbtCaptureGraph()
		{	
			// IMPORTANT NOTE: the ordre of these two array cannot be changed
			NovaT500DvbtCaptureGraph.PossibleBDAReceiverNamePrefixes = new string[] {"Nova-DT DVB-T Capture"};
			NovaT500DvbtCaptureGraph.PossibleBDASourceNamePrefixes	= new string[] {"Nova-DT DVB-T Tuner"};
		}
		#region private fields
		public static string[] PossibleBDAReceiverNamePrefixes;
		public static string[] PossibleBDASourceNamePrefixes;
		private bool isDisposed = false;
		#endregion

		#region constructors
		public NovaT500DvbtCaptureGraph(CaptureDevice device) : base(device)
		{
			// Dispose runs only if something in the try block throws before initCompleted is set.
			bool initCompleted = false;

			try
			{
				this.isDisposed			= false;
				initCompleted = true;				
			}
			finally
			{
				if(!initCompleted)
					Dispose();
			}
		}
		#endregion

		#region public methods
		#endregion

		#region protected methods
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			Log("Start to dispose NovaT500DvbtCaptureGraph");

			// Each class level keeps its own private isDisposed, so base disposal runs once per
			// level, while the logging, the Disposed state and the DVRLog reset run on every call.
			if(!isDisposed)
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
			this.graphState = GraphState.Disposed;
			Log("NovaT500DvbtCaptureGraph is disposed");

			CaptureDevice device = captureDevice as CaptureDevice;

			if(device.DVRLog != null)
				device.DVRLog = null;
		}
		#endregion
	}

	/// <summary>
	/// Nova-DT DVB-T card in NZ
	/// </summary>
	public class NovaT500DvbtCaptureGraphNZ : NovaT500DvbtCaptureGraph
	{
		#region private fields
		private bool isDisposed = false;
		#endregion

		#region constructors
		/// <summary>
		/// Same guarded construction as its base; all graph behaviour is inherited from
		/// NovaT500DvbtCaptureGraph.
		/// </summary>
		public NovaT500DvbtCaptureGraphNZ(CaptureDevice device) : base(device)
		{
			bool initCompleted = false;

			try
			{
				this.isDisposed			= false;
				initCompleted = true;				
			}
			finally
			{
				if(!initCompleted)
					Dispose();
			}
		}
		#endregion

		#region protected methods
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			Log("Start to dispose NovaT500DvbtCaptureGraphNZ...");

			if(!isDisposed)
			{
				try
				{
				}
				finally
				{
					// Chains to NovaT500DvbtCaptureGraph.Dispose, which in turn chains to
					// DvbtTvCaptureGraph, so one call writes log lines at both levels.
					base.Dispose(disposing);
				}
			}

			this.isDisposed = true;
			this.graphState = GraphState.Disposed;

			Log("NovaT500DvbtCaptureGraphNZ is disposed");

			CaptureDevice device = captureDevice as CaptureDevice;

			if(device.DVRLog != null)
				device.DVRLog = null;
		}
		#endregion
	}

	/// <summary>
	/// Hauppauge WinTV MOD7700 DVB-T card
	/// </summary>
	public class NovaTD500DvbtCaptureGraph : DvbtTvCaptureGraph
	{
		/// <summary>
		/// Same setup as NovaT500DvbtCaptureGraph, with this card's receiver and source prefixes.
		/// </summary>
		static NovaTD500DvbtCaptureGraph()
		{	
			// IMPORTANT NOTE: the ordre of these two array cannot be changed
			NovaTD500DvbtCaptureGraph.PossibleBDAReceiverNamePrefixes = new string[] {"Hauppauge WinTV MOD7700 DVB-T Capture"};
			NovaTD500DvbtCaptureGraph.PossibleBDASourceNamePrefixes	= new string[] {"Hauppauge WinTV MOD7700 DVB-T Tuner"};
		}
		#region private fields
		public static string[] PossibleBDAReceiverNamePrefixes;
		public static string[] PossibleBDASourceNamePrefixes;
		private bool isDisposed = false;
		#endregion

		#region constructors
		public NovaTD500DvbtCaptureGraph(CaptureDevice device) : base(device)
		{
			bool initCompleted = false;

			try
			{
				this.isDisposed			= false;
				initCompleted = true;				
			}
			finally
			{
				if(!initCompleted)
					Dispose();
			}
		}
		#endregion

		#region public methods
		#endregion

		#region protected methods
		/// <summary>
		/// This method is called in constructor, no exception should be thrown in this method (release in StopTvScanGraph() instead)
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			System.Diagnostics.StackTrace stackTrace = new System.Diagnostics.StackTrace();
			// Frame 1 is the method that called Dispose; its name is logged to trace where
			// disposal starts.
			System.Diagnostics.StackFrame sf = stackTrace.GetFrame(1);
			System.Reflection.MethodBase mb = sf.GetMethod();

			LnLog(string.Format("NovaTD500DvbtCaptureGraph::Dispose() is invoked by {0}:", mb.Name));
			Log("Start to dispose NovaTD500DvbtCaptureGraph...");

			if(!isDisposed)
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
			this.graphState = GraphState.Disposed;
			Log("NovaTD500DvbtCaptureGraph is disposed");

			CaptureDevice device = captureDevice as CaptureDevice;

			// The device log is cleared last, after this class's final log line has been written.
			if(device.DVRLog != null)
				device.DVRLog = null;
		}
		#endregion
	}
}

/*
 * Drives a digital TV tuner's DirectShow graph for channel scanning, recording control and
 * collection of EIT programme guide data. A channel scan runs on its own thread in
 * OnScanAllTVChannels, which tries each transponder, possibly at offset frequencies, and shares an
 * AutoResetEvent with OnServiceChangedThread, which signals it once the SI parser has read a
 * multiplex's services; afterwards visible services are probed for HD and the channel list is
 * serialized to XML. The guide methods share epgEventCache and pDvbSIParser: ScanEITEPG does a
 * one-off EIT read cut to a time window, InitEITEPG loads or creates the cache and a parser, and
 * UpdateEITEPG then merges present/following events into that cache during capture and rewrites
 * the XML file. Record and subtitle formats are read from registry values, with tuner-level values
 * overriding application-level ones. Many graph-building hooks are virtual and are empty or return
 * defaults in this class.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using DirectShowLib;
using System.Threading;
using System.Xml.Serialization;
using System.Xml;
using System.IO;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public partial class DVBCaptureGraph : CaptureGraph
    {
        /// <summary>
        /// Tuning space and tune request held for the graph; neither is read or assigned by any
        /// method in this class.
        /// </summary>
        protected ITuningSpace pTuningSpace = null;
        protected ITuneRequest pTuningRequest = null;
        protected GuideDataEventListener pGuideDataEvtListener = null;
        protected DVBServiceInformationParser pDvbSIParser = null;
        /// <summary>
        /// Starts at 0 and is not changed by any method in this class.
        /// </summary>
        protected UInt32 adviseCookie = 0;

        /// <summary>
        /// Raised by ScanEITEPG for its whole run and cleared in its finally block; UpdateEITEPG
        /// returns NotRunning while it is set, so the two guide paths never use the parser at the
        /// same time.
        /// </summary>
        protected bool isScanningEITEPG = false;
        public unsafe bool IsScanningEITEPG
        {
            get
            {
                return isScanningEITEPG;
            }
        }

        /// <summary>
        /// Only a setter is overridden; the extension is picked from recordFormat as it is at the
        /// moment of assignment, so a name set before Build has run DetermineRecordFormat follows
        /// the format current then. For example "show.mpg" becomes "show" plus the TS extension
        /// constant when recordFormat is ts, and the WTV extension constant otherwise.
        /// </summary>
        public override string CaptureFilename
        {
            set
            {
                string ext;
                // Any format other than wtv, which here can only be ts, gets the TS extension.
                if (recordFormat == DTTRecordFormat.wtv)
                {
                    ext = Constants.FILE_EXTENSION_WTV;
                }
                else
                {
                    ext = Constants.FILE_EXTENSION_TS;
                }
                captureFilename = System.IO.Path.ChangeExtension(value, ext);
            }
        }

        /// <summary>
        /// Exposes the service that DetectHDChannels, DetermineSubtitleFormat and IsH264Video read
        /// through pDvbService.
        /// </summary>
        public DvbService DVBService
        {
            get
            {
                return pDvbService;
            }
            set
            {
                pDvbService = value;
            }
        }

        /// <summary>
        /// Set in the constructor from the culture settings and later replaced by
        /// DetermineSubtitleFormat; CheckAndConnectSubtitleFilters branches on it.
        /// </summary>
        protected SubtitleEncodingType subtitleFormat;
        /// <summary>
        /// Only consulted when subtitleFormat is none; the initial dump value makes
        /// CheckAndConnectSubtitleFilters add the full WTV subtitle filters for WTV recordings.
        /// </summary>
        protected DVBTTeletextAction teletextAction = DVBTTeletextAction.dump;

        /// <summary>
        /// Standard Constructor
        /// </summary>
        public unsafe DVBCaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
            : base(device, videoPanelInput)
        {
            // run becomes true only after every step has finished, so an exception anywhere in the
            // try makes the finally call Dispose before the exception leaves the constructor. The
            // default capture name is built from the device name, its friendly ID in square
            // brackets and the WTV extension, and preview size starts at the PAL frame constants.
            bool run = false;
            try
            {
                String ext = Constants.FILE_EXTENSION_WTV;
                this.recordFileExt = ext;
                captureFilename = pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile(
                    captureDevice.Name.ToString() + "[" + captureDevice.FriendlyID.ToString() + "]" + ext);

                previewWidth = Constants.PAL_CaptureFrameWidth;
                previewHeight = Constants.PAL_CaptureFrameHeight;

                // detect subtitle format
                subtitleFormat = DirectShowUtils.Instance().CVCultureInfo.SubtitleFormat;

                Log(string.Format("Country code is set to {0}", DirectShowUtils.Instance().CVCultureInfo.CountryCode));

                // Stereo35mm is one of the two entries that AvailableAudioInputs reports.
                audioInput = AudioInput.Stereo35mm;

                run = true;
            }
            finally
            {
                if(!run)
                    Dispose();
            }
        }

        #region Tuning methods

        /// <summary>
        /// Build is only valid from GraphState.Init; any other state is reported through
        /// HandleRecorderException with E_FAIL before the state is moved on. The record format must
        /// be decided before the SBE graph is built because the graph and the capture extension
        /// depend on recordFormat and recordFileExt.
        /// </summary>
        public override void Build()
        {
            LnLog("DVBCaptureGraph::Build...");
            if (graphState != GraphState.Init)
                HandleRecorderException(E_FAIL, Messages.InvalidBuildState);
            graphState = GraphState.Building;
            DetermineRecordFormat();
            BuildSBECaptureGraph();
            // The SBE graph of a DVB tuner starts running while it is built.
            if (graphState == GraphState.Building)
                graphState = GraphState.Built;
            LogLn("DVBCaptureGraph::Build done.");
        }
        #endregion

        #region Scan methods

        /// <summary>
        /// Scan all the tv channels available in this country
        /// </summary>
        public override void ScanTunerServices(String fullPathToFrequencyXmlFile)
        {
            // Starts the graph, opens the COM callback connection and hands the frequency file and
            // a fresh AutoResetEvent to a worker thread running OnScanAllTVChannels. The same
            // event is passed to StartInternal, so the service-changed path can signal it and the
            // scan thread can wait on it between frequencies.
            LnLog("DVBCaptureGraph::ScanTunerServices...");
            Log(string.Format("fullPathToFrequencyXmlFile: {0}",
                fullPathToFrequencyXmlFile == null ? "not found" : fullPathToFrequencyXmlFile));

            isScanningTv = true;

            AutoResetEvent scanNextTvChannelEvent = new AutoResetEvent(false);
            this.StartInternal(scanNextTvChannelEvent);

            // The scanned-channel count is reset before the callback connection opens, so progress
            // events of this scan start from zero.
            numScannedChannel = 0;
            this.CreateCOMCallbackConnection();

            // A new scan thread is only created when none exists or the previous one has ended, so
            // a second call during a running scan starts no second worker.
            if (tvScanningThread == null || !tvScanningThread.IsAlive)
            {
                tvScanningThread = ThreadFactory.CreateThread(new ParameterizedThreadStart(this.OnScanAllTVChannels));
                tvScanningThread.Name = "DVB Channel Scan Thread";

                TunerScanObject tunerScanObj = new TunerScanObject(fullPathToFrequencyXmlFile, scanNextTvChannelEvent);

                tvScanningThread.Start(tunerScanObj);

                Log(string.Format("{0} is started", tvScanningThread.Name));
            }
        }
        #endregion

        /// <summary>
        /// Stops the graph
        /// </summary>
        public override void StopCapture()
        {
            // For the two application sources tested below, a WTV recording is stopped through the
            // SBE recorder first. Any exception from that step is logged and kept in
            // stopWTVRecordingException but not rethrown, so StopGraph, the stop timestamp and
            // clearing isCapturing always follow.
            Exception stopWTVRecordingException = null;
            LnLog("DVBCaptureGraph::StopCapture...");

            if (DirectShowUtils.appSrc == ApplicationSource.ALROTIAService ||
                DirectShowUtils.appSrc == ApplicationSource.OBLETRA)
            {
                if (this.recordFormat == DTTRecordFormat.wtv)
                {
                    try
                    {
                        pDShowFactory.StopSBERecord();
                    }
                    catch (Exception sbse)
                    {
                        stopWTVRecordingException = sbse;
                        Log(string.Format("Encountered an exception in StopCapture\r\n{0}",
                            stopWTVRecordingException.ToString()));
                    }
                }
            }

            StopGraph();
            stopRecordingTimeTick = DateTime.Now.Ticks;

            isCapturing = false;
            LogLn("DVBCaptureGraph::StopCapture done.");
        }
        /// <summary>
        /// Disposes and releases the SI parser and clears the scanning flag; ScanEITEPG calls this
        /// from its finally block, so a full EIT scan never leaves a parser behind for
        /// UpdateEITEPG.
        /// </summary>
        public virtual void StopEITEPGScan()
        {
            LnLog("StopEITEPGScan...");
            if (pDvbSIParser != null)
            {
                pDvbSIParser.Dispose();
                pDvbSIParser = null;
            }
            isScanningEITEPG = false;

            LogLn("StopEITEPGScan done.");
        }

        #region Connect methods

        public override void PrepareForCapture()
        {
        }

        protected DvbService pDvbService = null;

        /// <summary>
        /// This method sets up everything we need to scan the EPG using EIT present/following table.
        /// </summary>
        public bool ScanEITEPG(DvbService ds, DateTime epgStartTime, DateTime epgStopTime, string epgOutputFile)
        {
            // Reads the full EIT schedule for one service, cuts it to the programmes that overlap
            // the requested window, removes duplicates, writes the result to epgOutputFile and
            // keeps it as epgEventCache. A zero-tick start or stop time disables that side of the
            // filter. Returns true only when at least one event survives; exceptions are logged
            // and give false, and the finally block always disposes the parser and clears
            // isScanningEITEPG.
            bool retVal = false;
            List<EPG> tmpEPGList = null;

            // used to test the start/stop time for EPG on/after/before the start/end time of recording
            List<EPG> foundEPGListAfterStart = null;
            List<EPG> foundEPGListBeforeStop = null;
            EPG firstEPG = null;
            EPG lastEPG = null;

            try
            {
                LnLog("ScanEITEPG...");

                // A null file name or service is reported through HandleRecorderException with
                // E_INVALIDARG; if that throws, the outer catch turns it into a false result.
                if (epgOutputFile == null)
                    HandleRecorderException(E_INVALIDARG, "EPG output file has a NULL reference.");
                if (ds == null)
                    HandleRecorderException(E_INVALIDARG, "DvbService has a NULL reference.");

                Log(ds.DVBNetwork.ToStringNetwork());
                Log(ds.ToString());

                isScanningEITEPG = true;

                bool isEPGStartTimeValid = true;
                bool isEPGStopTimeValid = true;

                // DateTime ticks of 0 means default(DateTime), which is the caller's way to ask
                // for no lower bound here.
                if ((epgStartTime.Ticks == 0))
                {
                    isEPGStartTimeValid = false;
                    Log("EPG start time is 0!");
                }
                else
                {
                    Log(string.Format("EPG start time: {0}, ticks: {1}", epgStartTime.ToString(), epgStartTime.Ticks.ToString()));
                }
                if ((epgStopTime.Ticks == 0))
                {
                    isEPGStopTimeValid = false;
                    Log("EPG stop time is 0!");
                }
                else
                {
                    Log(string.Format("EPG stop time: {0}, ticks: {1}", epgStopTime.ToString(), epgStopTime.Ticks.ToString()));
                }
                Log(string.Format("EPG output file: {0}", epgOutputFile));

                // An existing parser is released before a new one is created for this service's
                // frequency, so only one parser is held at a time.
                if (pDvbSIParser != null)
                {
                    DisposeDVBSIParser();
                }

                pDvbSIParser = this.CreateEPGParser(ds.DVBNetwork.Frequency, 0, false);

                if (pDvbSIParser == null)
                {
                    Log("Could not create DVB SI parser!");
                    return false;
                }

                // An interrupted scan is still used when it produced events; only an unfinished
                // scan with an empty list ends the method with false.
                bool scanFinished = pDvbSIParser.GetEPG_EIT(ds.ServiceID);
                if (scanFinished == false &&
                    pDvbSIParser.EPGWrapper.EPGList.Count == 0)
                {
                    Log("EPG scan is interrupted and no EPG data is retrieved. return.");
                    return false;
                }

                // The output document carries the service's network identity and the
                // default-authority values found by the parser, so the written XML identifies
                // which service the events belong to.
                XmlEPG tmpEpgEvents = new XmlEPG();
                XmlEPG.Channel tmpChannel = new XmlEPG.Channel();
                tmpChannel.Bandwidth = ds.DVBNetwork.Bandwidth;
                tmpChannel.Frequency = ds.DVBNetwork.Frequency;
                tmpChannel.ONID = ds.DVBNetwork.OriginalNetworkID;
                tmpChannel.TSID = ds.DVBNetwork.TransportStreamID;
                tmpChannel.SID = ds.ServiceID;
                tmpChannel.SubChannel = ds.ServiceName;
                tmpChannel.DefaultAuthority = pDvbSIParser.EPGWrapper.EPGChannel.DefaultAuthority;
                tmpChannel.IsDefaultAuthorityManual = pDvbSIParser.EPGWrapper.EPGChannel.IsDefaultAuthorityManual;
                tmpEpgEvents.EPGChannel = tmpChannel;

                tmpEPGList = null;
                // Sorting here uses EPG's own comparison; the later picks of first and last
                // matches rely on this ordering of the matched sub-lists.
                pDvbSIParser.EPGWrapper.EPGList.Sort();
                Log(string.Format("Total EPG data: {0}", pDvbSIParser.EPGWrapper.EPGList.Count));

                if (isEPGStartTimeValid == true)
                {
                    LnLog("Searching for the first EPG...");
                    // RecordingTimePoint and the time limits are static on EPG and are read by the
                    // predicate methods passed to FindAll, so each value must be assigned before
                    // the FindAll that uses it.
                    EPG.RecordingTimePoint = epgStartTime.Ticks;
                    // This finds events running at epgStartTime. The start limit therefore snaps
                    // back to the start of the programme on air at that time.
                    foundEPGListAfterStart = pDvbSIParser.EPGWrapper.EPGList.FindAll(EPG.IsRecordingTimeInTheMiddleOfEPGShow);
                    foundEPGListAfterStart.Sort();
                    if (foundEPGListAfterStart.Count == 0)
                    {
                        Log("Could not find the first EPG!");
                        // When no event is on air at the start time, the requested start time
                        // itself is used as the lower bound.
                        EPG.EPGStartTimeLimit = epgStartTime.Ticks;
                    }
                    else
                    {
                        // The list is sorted, so the last match is the latest-sorted event
                        // covering the start time, and it becomes the start limit.
                        firstEPG = foundEPGListAfterStart[foundEPGListAfterStart.Count - 1];
                        Log(string.Format("First EPG: {0}", firstEPG.ToString()));
                        // Example: with a start time of 20:10 and a programme on air from 20:00 to
                        // 21:00, the start limit becomes 20:00, so that programme is kept whole.
                        EPG.EPGStartTimeLimit = firstEPG.StartTimeStampLocal;
                    }
                    // The start filter is applied to the full parser list, not only to the events
                    // found at the start time.
                    tmpEPGList = pDvbSIParser.EPGWrapper.EPGList.FindAll(EPG.EPGStartTimeLaterThan);
                    Log(string.Format("Fitering EPG after start time: {0}, total EPG: {1}", epgStartTime.ToString(), tmpEPGList.Count));
                }

                // With both times valid, this block narrows the start-filtered list; with only a
                // stop time it works on a copy of the full list, leaving the parser's list
                // unchanged.
                if (isEPGStopTimeValid == true)
                {
                    // Stop filtering runs on the result of start filtering. With an invalid
                    // start time it runs on the full list.
                    if (tmpEPGList == null)
                        tmpEPGList = new List<EPG>(pDvbSIParser.EPGWrapper.EPGList);
                    if (tmpEPGList != null)
                    {
                        LnLog("Searching for the last EPG...");
                        // The same static time point is reused for the stop side, overwriting the
                        // start value set above.
                        EPG.RecordingTimePoint = epgStopTime.Ticks;
                        foundEPGListBeforeStop = tmpEPGList.FindAll(EPG.IsRecordingTimeInTheMiddleOfEPGShow);
                        foundEPGListBeforeStop.Sort();
                        if (foundEPGListBeforeStop.Count == 0)
                        {
                            Log("Could not find the last EPG!");
                            // With no programme on air at the stop time, the requested stop time
                            // itself is the upper bound.
                            EPG.EPGStopTimeLimit = epgStopTime.Ticks;
                        }
                        else
                        {
                            // Matches are taken from the list filtered so far. The first sorted
                            // event covering the stop time becomes the stop limit, so the
                            // programme running at the stop time is kept whole.
                            lastEPG = foundEPGListBeforeStop[0];
                            Log(string.Format("Last EPG: {0}", lastEPG.ToString()));
                            // Example: a stop time of 21:40 inside a programme from 21:30 to 22:00
                            // sets the stop limit to 22:00.
                            EPG.EPGStopTimeLimit = lastEPG.StopTimeStampLocal;
                        }
                        // The filtered list replaces tmpEPGList, so the result now satisfies both
                        // limits that were valid.
                        tmpEPGList = tmpEPGList.FindAll(EPG.EPGStopTimeEarlierThan);
                        Log(string.Format("Filtering EPG before stop time: {0}, total EPG: {1}", epgStopTime.ToString(), tmpEPGList.Count));
                    }
                }

                // Reached when neither time was valid, because then no filter ever created a list;
                // in that case nothing is written and false is returned.
                if (tmpEPGList == null)
                {
                    Log("epgList has null reference!");
                    return false;
                }

                // change to remove redundant EPG data
                for (int index = 0; index < tmpEPGList.Count; index++)
                {
                    // Each candidate is compared with Equals against every event already accepted,
                    // so the first occurrence wins and later equal events are dropped; the cost
                    // grows with the square of the event count.
                    bool foundRedundantEPG = false;
                    // remove redundant events
                    for (int i = 0; i < tmpEpgEvents.EPGList.Count; i++)
                    {
                        if (tmpEpgEvents.EPGList[i].Equals(tmpEPGList[index]))
                        {
                            Log(string.Format("foundRedundantEPG is true! {0}", tmpEPGList[index].ToString()));
                            foundRedundantEPG = true;
                            break;
                        }
                    }
                    Log(string.Format("foundRedundantEPG: {0}", foundRedundantEPG.ToString()));
                    if (false == foundRedundantEPG)
                        tmpEpgEvents.EPGList.Add(tmpEPGList[index]);
                }

                LnLog("======================== EPG Summary start ========================");
                Log(string.Format("After redundancy filtering, total EPG data: {0}", tmpEpgEvents.EPGList.Count));
                for (int index = 0; index < tmpEpgEvents.EPGList.Count; index++)
                {
                    LnLog(tmpEpgEvents.EPGList[index].ToString());
                }
                LogLn("======================== EPG Summary end ========================");

                // A failure to write the XML file is only logged; the events are still cached and
                // counted in the result.
                try
                {
                    //serialize EPG data to a file (epgOutputFile) in XML format
                    DirectShowUtils.Instance().WriteXmlEPG(new FileInfo(epgOutputFile), tmpEpgEvents);
                }
                catch (Exception ex)
                {
                    Log(string.Format("Encountered an exception when saving EPG.\r\n{0}", ex.ToString()));
                }

                // If EPG scan finishes successfully, we cache that EPG for future use
                epgEventCache = tmpEpgEvents;

                // An empty but successfully written guide still returns false.
                retVal = tmpEpgEvents.EPGList.Count > 0;
            }
            catch (Exception ex)
            {
                LogException(ex);
                retVal = false;
            }
            finally
            {
                // The parser is released on every exit path, including the early returns above,
                // because this finally runs for them too.
                StopEITEPGScan();
                isScanningEITEPG = false;
                LogLn("ScanEITEPG done.");
            }

            return retVal;
        }
        

        /// <summary>
        /// Init EIT EPG cache
        /// </summary>
        public bool InitEITEPG(DvbService ds, string epgOutputFile, DateTime recordingStartTime, DateTime recordingStopTime)
        {
            // Prepares UpdateEITEPG: makes sure epgEventCache exists, marks cached events outside
            // the recording window as outdated and creates a fresh parser. An already loaded cache
            // is kept and the XML file is not read again. Returns false for a null service or file
            // name, when the cache has no channel, or when the parser cannot be created;
            // exceptions are logged and give false.
            LnLog("InitEITEPG...");
            Log(string.Format("epgOutputFile: {0}", epgOutputFile));
            Log(string.Format("recording period: {0} - {1}", recordingStartTime.ToString(), recordingStopTime.ToString()));

            try
            {
                if (ds == null || epgOutputFile == null)
                {
                    return false;
                }

                //load configuration file  (XML format)
                if (epgEventCache == null)
                {
                    //detect the existence of epg xml file
                    if (File.Exists(epgOutputFile))
                    {
                        Log("Found epg xml file.");
                        // The cache is whatever ReadXmlEPG returns; if it has no channel the check
                        // below makes the method return false.
                        epgEventCache = DirectShowUtils.Instance().ReadXmlEPG(new FileInfo(epgOutputFile));
                    }
                    else
                    {
                        Log("Could not find epg xml file. create empty cache.");
                        // A new empty cache receives the service's network and service
                        // identifiers, which UpdateEITEPG later compares against the parser's
                        // channel before accepting events.
                        epgEventCache = new XmlEPG();
                        // set up the parameters for the current channel; this information will be retrieved later with the sinal channel rescan

                        XmlEPG.Channel tmpChannel = new XmlEPG.Channel();
                        tmpChannel.Bandwidth = ds.DVBNetwork.Bandwidth;
                        tmpChannel.Frequency = ds.DVBNetwork.Frequency;
                        tmpChannel.ONID = ds.DVBNetwork.OriginalNetworkID;
                        tmpChannel.TSID = ds.DVBNetwork.TransportStreamID;
                        tmpChannel.SID = ds.ServiceID;
                        tmpChannel.SubChannel = ds.ServiceName;
                        epgEventCache.EPGChannel = tmpChannel;
                    }
                }

                if (epgEventCache != null &&
                    epgEventCache.EPGChannel != null)
                {
                    for (int index = 0; index < epgEventCache.EPGList.Count; index++)
                    {
                        EPG epg = epgEventCache.EPGList[index];
                        // Outdated events stay in the cache; UpdateEITEPG reads the flag and skips
                        // changing the times of such entries.
                        if (epg.IsEPGWithinCurrentTunerRecordingTimeFrame(recordingStartTime, recordingStopTime) == false)
                        {
                            epg.IsOutdated = true;
                            Log(string.Format("Detected outdated EPG:\n{0}", epg.ToString()));
                        }
                    }

                    Log(string.Format("EPG event cache was initialized ({0} entries).", epgEventCache.EPGList.Count));

                    if (pDvbSIParser != null)
                    {
                        DisposeDVBSIParser();
                    }

                    // The parser is created with its third argument set to true, unlike the false
                    // used by ScanEITEPG; success of the whole call depends only on this creation.
                    pDvbSIParser = this.CreateEPGParser(ds.DVBNetwork.Frequency, 0, true);
                    return (pDvbSIParser != null);
                }
                Log("Unable to validate EPG event cache.");
                return false;
            }
            catch (Exception ex)
            {
                LnLog(string.Format("Encountered an exception in InitEITEPG.\r\n{0}", ex.ToString()));
                return false;
            }
        }

        /// <summary>
        /// Polls the present/following events during capture and merges them into epgEventCache,
        /// rewriting the XML file when anything changed. It returns NotRunning outside capture or
        /// during a full EIT scan, NotInitialised without file, parser or cached channel, Failed
        /// for a null service or any exception, Timeout when the now/next read fails, Updated after
        /// a write, Processsed when events were seen without changes and ProcessedNoMatch
        /// otherwise. The two ref indexes remember where the first and second now/next events were
        /// found in the cache on the previous call.
        /// </summary>
        public EITUpdateStatus UpdateEITEPG(DvbService ds, DateTime recordingStartTime, DateTime recordingStopTime, string epgOutputFile,
            ref int lastNowNextIndex1, ref int lastNowNextIndex2)
        {
            EPG pfEvent = null;
            EPG cachedEvent = null;
            int cachedEventIndex;
            String sysTimeUpdate;
            string[] temp;

            bool updated = false;	// Set to true if anything in the XML file changes
            int epgCounter = 0;			// Count how many event are valid.
            int numberOfNowNext = 0;
            String prefix;
            
            try
            {
                LnLog("UpdateEITEPG...");
                Log(string.Format("recording period: {0} - {1}", recordingStartTime.ToString(), recordingStopTime.ToString()));
                Log(string.Format("lastNowNextIndex1: {0}, lastNowNextIndex2: {1}", lastNowNextIndex1.ToString(), lastNowNextIndex2.ToString()));
                if (isCapturing == false || isScanningEITEPG == true)
                {
                    Log("Can only get P/F EPG during capture. Return.");
                    return EITUpdateStatus.NotRunning;
                }
                if (epgOutputFile == null || this.pDvbSIParser == null)
                {
                    Log("P/F EPG is not initialized. Return.");
                    return EITUpdateStatus.NotInitialised;
                }
                if (epgEventCache == null || epgEventCache.EPGChannel == null)
                {
                    Log("P/F EPG is not initialized. Return.");
                    return EITUpdateStatus.NotInitialised;
                }
                if (ds == null)
                {
                    Log("Invalid DvbService! Return.");
                    return EITUpdateStatus.Failed;
                }

                // A non-empty cache passes its stored default authority to the service before the
                // parser reads now/next events.
                if (epgEventCache.EPGList.Count > 0)
                {
                    ds.DefaultAuthority = epgEventCache.EPGChannel.DefaultAuthority;
                }

                if (pDvbSIParser.GetEPG_NowNext(ds, epgEventCache.EPGChannel.IsDefaultAuthorityManual) == false)
                {
                    Log("EITUpdateStatus::Timeout.");
                    return EITUpdateStatus.Timeout;
                }

                epgCounter = 0;
                // numberOfNowNext is only logged; the parser list is filtered into updatedEPGList
                // below.
                numberOfNowNext = pDvbSIParser.EPGWrapper.EPGList.Count;
                LnLog(string.Format("Number of p/f found: {0}", numberOfNowNext.ToString()));

                bool first = true;

                // remove outdated p/f from the list
                List<EPG> updatedEPGList = new List<EPG>();
                // Events outside the recording window are dropped but still counted in epgCounter,
                // so a poll that only finds such events returns Processsed rather than
                // ProcessedNoMatch.
                for (int index = 0; index < pDvbSIParser.EPGWrapper.EPGList.Count; index++)
                {
                    EPG candidate = pDvbSIParser.EPGWrapper.EPGList[index];
                    if (candidate.IsEPGWithinCurrentTunerRecordingTimeFrame(recordingStartTime, recordingStopTime) == true)
                        updatedEPGList.Add(candidate);
                    else
                    {
                        epgCounter++;
                        Log(string.Format("Detected outdated EPG:\n{0}", candidate.ToString()));
                    }
                }
                int relevantNumberOfNowNext = updatedEPGList.Count;
                LnLog(string.Format("Number of current p/f found: {0}", relevantNumberOfNowNext.ToString()));

                // Two events with the same CRID that meet end to start are joined into one: for
                // 20:00–20:30 and 20:30–21:00 the first becomes 20:00–21:00, gets IsMerged and the
                // second is removed.
                if (updatedEPGList.Count == 2)
                {
                    EPG epg = updatedEPGList[0];
                    EPG nextEpg = updatedEPGList[1];
                    if (epg.EqualsCRID(nextEpg) == true && epg.StopTimeStampUTC == nextEpg.StartTimeStampUTC)
                    {
                        Log(string.Format("Detected special EPG to merger!\r\npf1:{0}\r\npf2:{1}", epg.ToString(), nextEpg.ToString()));
                        epg.StopTimeStampUTC = nextEpg.StopTimeStampUTC;
                        epg.IsMerged = true;
                        updatedEPGList[0] = epg;
                        updatedEPGList.RemoveAt(1);
                    }
                }

                // Events are handled in list order; the first uses lastNowNextIndex1 and any later
                // one uses lastNowNextIndex2, because first is cleared at index 1 and never set
                // again.
                for (int pfEventIndex = 0; pfEventIndex < updatedEPGList.Count; pfEventIndex++)
                {
                    // Log each event found in the PFTable
                    LnLog(string.Format("Next p/f: {0}", pfEventIndex.ToString()));

                    if (pfEventIndex == 1)
                    {
                        first = false;
                    }

                    bool isUpdateOfModifiedEITEPG = false;

                    pfEvent = updatedEPGList[pfEventIndex];
                    // cachedEvent is reset for each event so a match from the previous iteration
                    // cannot leak into this one.
                    cachedEvent = null;

                    //Make sure we are using the correct service
                    if (pDvbSIParser.EPGWrapper.EPGChannel.SID != epgEventCache.EPGChannel.SID ||
                        pDvbSIParser.EPGWrapper.EPGChannel.ONID != epgEventCache.EPGChannel.ONID ||
                        pDvbSIParser.EPGWrapper.EPGChannel.TSID != epgEventCache.EPGChannel.TSID)
                    {
                        // A parser channel whose service, original network or transport stream ID
                        // differs from the cached channel makes every event skipped, and skipped
                        // events are not counted in epgCounter.
                        continue;
                    }

                    // Invalid CRIDs are only logged; the event is still processed and may be
                    // matched or added.
                    if (false == DirectShowUtils.Instance().IsEPGCridValid(pfEvent.CRIDItem))
                    {
                        Log(string.Format("### invalid crid item: {0}", pfEvent.CRIDItem));
                    }
                    if (false == DirectShowUtils.Instance().IsEPGCridValid(pfEvent.CRIDSeries))
                    {
                        Log(string.Format("### invalid crid series: {0}", pfEvent.CRIDSeries));
                    }

                    //search exisiting EPG
                    for (int index = 0; index < epgEventCache.EPGList.Count; index++)
                    {
                        // A CRID match selects the first matching cache entry and sends the event
                        // down the update path below.
                        if (epgEventCache.EPGList[index].EqualsCRID(pfEvent))
                        {
                            cachedEvent = epgEventCache.EPGList[index];
                            isUpdateOfModifiedEITEPG = true;
                            LnLog(string.Format("Matching cache EPG:\r\n{0}", epgEventCache.EPGList[index].ToString()));
                            break;
                        }
                    }
                    epgCounter++;
                    // An event ID that differs from the matched cache entry is only logged; the
                    // cache entry keeps its own ID.
                    if (isUpdateOfModifiedEITEPG == true)
                    {
                        // In the standard document, figure 20 and 21 show that:
                        // If the eventId is in the PF table, it also can be found in the schedule table with same eventId.
                        // Mostly that's really happened. But sometimes when you scan PF and schedule information using 3rd party
                        // EIT parser, unfortunately it can't be found in the schedule. The reason for this is: the event has passed(already
                        // has been broadcasted for a while, i.e. 5 minutes are gone by for some TV channels), so the event information in
                        // schedule table can't be found and on the other hand the PF shows the information about the future event.
                        // A figure in the Document shows that PF only update itself and the schedule table triggers the PF to update the event.
                        // That's how and why these problems appear.
                        if (cachedEvent.EventId != pfEvent.EventId)
                        {
                            LnLog(string.Format("old P/F (modified id): {0}", pfEvent.ToString()));
                        }
                    }
                    else
                    {
                        // Case : We are looking for the PF EPG but we have no entry for in the cache for NowNext.
                        // This maybe because the User has paused the application and moved away from where the last entry was put in.
                        // The first scan we are doing is to ensure that the  PF is not in the CACHE, and match the EventID.
                        
                        // Find version of the EIT by matching eventID
                        bool foundEPGgWithSameID = false;
                        // Without a CRID match, an event whose ID already exists in the cache is
                        // ignored rather than added a second time.
                        for (int i = 0; i < epgEventCache.EPGList.Count; i++)
                        {
                            if (epgEventCache.EPGList[i].EqualsEventID(pfEvent))
                            {
                                foundEPGgWithSameID = true;
                                break;
                            }
                        }
                        LnLog(string.Format("foundEPGgWithSameID in cache: {0}", foundEPGgWithSameID.ToString()));
                        if (foundEPGgWithSameID == true)
                        {
                            LnLog(string.Format("Found a p/f EPG with the same id as a cached EPG: {0}", pfEvent.ToString()));
                            continue;		// go for next event!
                        }

                        // Determine if we have a time overlapping in the GUIDE table
                        bool foundOverlapedEPG = false;
                        // An event whose time overlaps any cached event is not added, so the cache
                        // never gains two overlapping entries from this path.
                        for (int epgEventIndex = 0; epgEventIndex < epgEventCache.EPGList.Count; epgEventIndex++)
                        {
                            if (epgEventCache.EPGList[epgEventIndex].IsEPGTimeOverlapped(pfEvent) == true)
                            {
                                foundOverlapedEPG = true;
                                break;
                            }
                        }
                        LnLog(string.Format("foundOverlapedEPG: {0}", foundOverlapedEPG.ToString()));
                        if (foundOverlapedEPG == true)
                        {
                            LnLog(string.Format("Found a p/f EPG overlap with a cached EPG: {0}", pfEvent.ToString()));
                            // if found overlapped, don't save it
                            continue;		// go for next event
                        }

                        LnLog(string.Format("Add new P/F EPG to cache: {0}", pfEvent.ToString()));
                        // The event is added and the list sorted at once, so IndexOf below returns
                        // its position among its sorted neighbours.
                        epgEventCache.EPGList.Add(pfEvent);
                        // Sort the list, so that overlaped events are at the back.
                        epgEventCache.EPGList.Sort();
                        if (string.IsNullOrEmpty(epgEventCache.EPGChannel.DefaultAuthority) &&
                            pDShowFactory.DShowUtility.IsEPGCridValid(pDvbSIParser.EPGWrapper.EPGChannel.DefaultAuthority))
                        {
                            temp = pDvbSIParser.EPGWrapper.EPGChannel.DefaultAuthority.Split("/".ToCharArray());
                            prefix = Constants.CRID_PREFIX;
                            sysTimeUpdate = prefix + temp[2];
                            epgEventCache.EPGChannel.DefaultAuthority = sysTimeUpdate;
                            epgEventCache.EPGChannel.IsDefaultAuthorityManual = pDvbSIParser.EPGWrapper.EPGChannel.IsDefaultAuthorityManual;
                        }

                        int indexCurrentEPG = epgEventCache.EPGList.IndexOf(pfEvent);
                        // Only an event with a predecessor in the sorted cache can move that
                        // predecessor's stop time.
                        if (indexCurrentEPG >= 1)
                        {
                            int indexPreviousEPG = indexCurrentEPG - 1;
                            if (pfEvent.StartTimeStampUTC < epgEventCache.EPGList[indexPreviousEPG].StartTimeStampUTC)
                            {
                                LnLog(string.Format("Stop time of preceding EPG becomes earlier than its start time if continue to update! Don't update.\r\nOld:{0}", epgEventCache.EPGList[indexPreviousEPG].ToStringShort()));
                            }

                            // The log above is informational; this condition itself blocks the
                            // change when the new event does not start after the predecessor.
                            // Example: predecessor 20:00–20:40 and new event from 20:30 make the
                            // predecessor 20:00–20:30.
                            if ((epgEventCache.EPGList[indexPreviousEPG].StopTimeStampUTC != pfEvent.StartTimeStampUTC) &&
                                (pfEvent.StartTimeStampUTC > epgEventCache.EPGList[indexPreviousEPG].StartTimeStampUTC))
                            {
                                LnLog(string.Format("Stop time of preceding EPG is updated!\r\nOld:{0}", epgEventCache.EPGList[indexPreviousEPG].ToStringShort()));
                                epgEventCache.EPGList[indexPreviousEPG].StopTimeStampUTC = pfEvent.StartTimeStampUTC;
                                LnLog(string.Format("\r\nNew:{0}", epgEventCache.EPGList[indexPreviousEPG].ToStringShort()));
                            }
                        }
                        // Adding a new event always marks the cache as changed, so the file is
                        // rewritten at the end.
                        updated = true;
                        continue;		// go for next event
                    }

                    // Only a CRID match reaches this point; every other path ended with continue.
                    if (cachedEvent != null)
                    {
                        // The position is needed for the neighbour checks and is stored back into
                        // the matching ref index below.
                        cachedEventIndex = epgEventCache.EPGList.IndexOf(cachedEvent);
                        int lastNowNextIndex;
                        if (first == true)
                            lastNowNextIndex = lastNowNextIndex1;
                        else
                            lastNowNextIndex = lastNowNextIndex2;
                        Log(string.Format("cachedEventIndex: {0}", cachedEventIndex.ToString()));
                        Log(string.Format("lastNowNextIndex: {0}", lastNowNextIndex.ToString()));
                        // The repeated-event test applies only when the matched entry sits before
                        // the index remembered from the last poll and has the same length as the
                        // incoming event.
                        isUpdateOfModifiedEITEPG = false;
                        // The following block of codes apply the logic:
                        // I detected in some cases, there may be some EPG like this:
                        // 1. [META: AAAA, start: 1:00, stop: 1:30]   <--- first pf
                        // 2. [META: BBBB, start: 1:30, stop: 2:00]   <--- second pf
                        // 3. [META: AAAA, start: 1:00, stop: 1:30]   <--- positive detected 3rd pf
                        // For this reason, we need to check if it's valid to detect
                        // And we assume after N EPG (depends on when to run UpdateEITEPG) we may detect 
                        // the same pf, but there may be repeated information which should not be filtered
                        // out we need to carefully filter them out for the correctness of EPG data

                        if ((cachedEventIndex >= 0 && cachedEventIndex < lastNowNextIndex) &&
                            cachedEvent.EqualsLength(pfEvent) == true)
                        {
                            Log("Detected a repeated EPG!");

                            bool foundEPG2 = false;
                            // A cached entry with the same CRID that compares equal to the
                            // incoming event means the event is already stored, so nothing
                            // changes.
                            for (int index = 0; index < epgEventCache.EPGList.Count; index++)
                            {
                                if (epgEventCache.EPGList[index].EqualsCRID(pfEvent) == true)
                                {
                                    if (epgEventCache.EPGList[index].CompareTo(pfEvent) == 0)
                                    {
                                        // The cached event is the same as the pf event
                                        foundEPG2 = true;
                                        break;
                                    }
                                }
                            }
                            bool foundRepeatedEPG = foundEPG2;
                            Log(string.Format("foundRepeatedEPG: {0}", foundRepeatedEPG.ToString()));

                            if (foundEPG2 == true)
                            {
                                Log(string.Format("Found the same repeated EPG in cache. Ignore it:\n{0}", pfEvent.ToString()));
                                continue;		// to the next event
                            }

                            // if the pf is not in the cache which have the same content as a repeated EPG,
                            // we need to search all the EPGs with the same CRID. If we can find an EPG in the cache which
                            // has the same event id as the pf event, we remove this old EPG from the cache and add the pf event
                            // to the cache
                            bool foundSameEPG = false;
                            // Among same-CRID entries, one with the same event ID but different
                            // content becomes the entry to update; the index is recomputed for it.
                            List<EPG> sameCRIDEPGList = new List<EPG>();
                            for (int index = 0; index < epgEventCache.EPGList.Count; index++)
                            {
                                if (epgEventCache.EPGList[index].EqualsCRID(pfEvent))
                                {
                                    // EPG has the same crid
                                    sameCRIDEPGList.Add(epgEventCache.EPGList[index]);
                                }
                            }
                            for (int index = 0; index < sameCRIDEPGList.Count; index++)
                            {
                                if (sameCRIDEPGList[index].EqualsEventID(pfEvent) == true
                                        && sameCRIDEPGList[index].CompareTo(pfEvent) != 0)
                                {
                                    // The cached EPG with the same crid has the same event id as the PF, and it has different content
                                    foundSameEPG = true;
                                    cachedEvent = sameCRIDEPGList[index];
                                    cachedEventIndex = epgEventCache.EPGList.IndexOf(cachedEvent);
                                    LnLog(string.Format("UPDATED cached p/f:\r\n{0}", cachedEvent.ToString()));
                                    Log(string.Format("UPDATED cachedEventIndex: {0}", cachedEventIndex.ToString()));
                                    break;
                                }
                            }
                            Log(string.Format("foundSameEPG: {0}", foundSameEPG.ToString()));

                            // With no such entry the event is stored as a separate repeat and the
                            // cache counts as changed.
                            if (foundSameEPG == false)
                            {
                                epgEventCache.EPGList.Add(pfEvent);
                                epgEventCache.EPGList.Sort();

                                updated = true;
                                isUpdateOfModifiedEITEPG = true;
                                Log(string.Format("Added a repeated EPG to cache:\n{0}", pfEvent.ToString()));
                                continue;			// go for next event
                            }
                        }

                        // The remembered index is written back to the ref argument for this slot,
                        // so the next poll compares against it.
                        if (first == true)
                            lastNowNextIndex1 = cachedEventIndex;
                        else
                            lastNowNextIndex2 = cachedEventIndex;
                        LnLog(string.Format("cachedEvent->IsMerged: {0}", cachedEvent.IsMerged.ToString()));
                        LnLog(string.Format("cachedEvent->IsOutdated: {0}", cachedEvent.IsOutdated.ToString()));
                        // Outdated entries, marked by InitEITEPG, and merged entries keep their
                        // times; only others are updated when start or stop differ.
                        if (cachedEvent.IsOutdated == false && cachedEvent.IsMerged == false)
                        {
                            if (pfEvent.StartTimeStampGPS != cachedEvent.StartTimeStampGPS ||
                                pfEvent.StopTimeStampGPS != cachedEvent.StopTimeStampGPS)
                            {
                                // The neighbour checks are made before any change, so they
                                // describe the cache as it was; the preceding check is false for
                                // the first entry and the later one for the last.
                                bool isPrecedingEPGTimeConsecutive = false;
                                int indexPreceding = cachedEventIndex - 1;
                                if (indexPreceding >= 0)
                                    isPrecedingEPGTimeConsecutive = epgEventCache.EPGList[indexPreceding].IsConsecutive(cachedEvent);
                                Log(string.Format("isPrecedingEPGTimeConsecutive: {0}", isPrecedingEPGTimeConsecutive.ToString()));

                                bool isLaterEPGTimeConsecutive = false;
                                int indexLater = cachedEventIndex + 1;
                                if (indexLater < epgEventCache.EPGList.Count)
                                    isLaterEPGTimeConsecutive = epgEventCache.EPGList[indexLater].IsConsecutive(cachedEvent);
                                Log(string.Format("isLaterEPGTimeConsecutive: {0}", isLaterEPGTimeConsecutive.ToString()));

                                DateTime now = DateTime.Now;
                                DateTime sysStopTime = new DateTime(cachedEvent.StopTimeStampLocal);
                                // Example: a cached stop time of 20:00 gives a report time of
                                // 20:35; from 20:34:50 onwards the entry is treated as already
                                // reported and its times are left as they are.
                                DateTime epgReportTime = sysStopTime.AddMinutes(35);
                                if (epgReportTime.AddSeconds(-10) < now)
                                {
                                    //We have previously logged this EPG to the epg Xml file, as 35 minutes has passed
                                    sysTimeUpdate = new DateTime(cachedEvent.StopTimeStampLocal).AddMinutes(35).ToString();
                                    Log(string.Format("cached EPG report time is passed!\r\n{0}\r\nEPG reporting time:{1}",
                                        cachedEvent.ToStringShort(), sysTimeUpdate));
                                    Log(string.Format("EPG start/stop time is logged!\r\nOld:{0}\r\nNew:{1}",
                                        cachedEvent.ToStringShort(), pfEvent.ToStringShort()));
                                    continue;		// go for next event
                                }

                                // Copy the new times across
                                Log(string.Format("EPG start/stop time is updated!\r\nOld:{0}\r\n", cachedEvent.ToStringShort()));
                                // Only the GPS start and stop times and the merged flag are
                                // copied; the rest of the cached entry is kept.
                                epgEventCache.EPGList[cachedEventIndex].StartTimeStampGPS = pfEvent.StartTimeStampGPS;
                                epgEventCache.EPGList[cachedEventIndex].StopTimeStampGPS = pfEvent.StopTimeStampGPS;
                                epgEventCache.EPGList[cachedEventIndex].IsMerged = pfEvent.IsMerged;
                                Log(string.Format("New:{0}", epgEventCache.EPGList[cachedEventIndex].ToStringShort()));

                                Log(string.Format("pfEvent->IsMerged: {0}", pfEvent.IsMerged.ToString()));
                                try
                                {
                                    // When the incoming event is a merge, a consecutive same-CRID
                                    // follower is now covered by the extended entry and is
                                    // removed; the follower check is then redone against the
                                    // shorter list. Exceptions here are logged and do not stop the
                                    // update.
                                    if (pfEvent.IsMerged == true &&
                                        indexLater < epgEventCache.EPGList.Count &&
                                        epgEventCache.EPGList[indexLater].EqualsCRID(pfEvent) &&
                                        isLaterEPGTimeConsecutive == true)
                                    {
                                        Log(string.Format("Removed a cached EPG:\r\n{0}", epgEventCache.EPGList[indexLater].ToString()));
                                        epgEventCache.EPGList.RemoveAt(indexLater);
                                        isLaterEPGTimeConsecutive = indexLater < epgEventCache.EPGList.Count &&
                                            epgEventCache.EPGList[indexLater].IsConsecutive(cachedEvent);
                                    }
                                }
                                catch (Exception ex)
                                {
                                    LogException(ex);
                                }
                                updated = true;

                                // Update the EPG stop time preceding current EPG stop time
                                bool isConsecutive = false;
                                int indexCurrentEPG = cachedEventIndex;
                                int indexPreviousEPG = indexCurrentEPG - 1;
                                // Only logged; the condition in the next block is what prevents a
                                // predecessor's stop time from falling before its start time.
                                if (indexPreviousEPG >= 0 &&
                                    pfEvent.StartTimeStampUTC < epgEventCache.EPGList[indexPreviousEPG].StartTimeStampUTC)
                                {
                                    LnLog(string.Format("Stop time of preceding EPG becomes earlier than its start time if continue to update! Don't update.\r\nOld:{0}", epgEventCache.EPGList[indexPreviousEPG].ToStringShort()));
                                }

                                // isPrecedingEPGTimeConsecutive can only be true when
                                // indexPreviousEPG is at least 0, and && stops evaluation
                                // otherwise, so the list is never read at index -1.
                                if (isPrecedingEPGTimeConsecutive == true &&
                                    (epgEventCache.EPGList[indexPreviousEPG].StopTimeStampUTC != pfEvent.StartTimeStampUTC) &&
                                (pfEvent.StartTimeStampUTC > epgEventCache.EPGList[indexPreviousEPG].StartTimeStampUTC))
                                {
                                    isConsecutive = true;
                                    LnLog(string.Format("Stop time of preceding EPG is updated!\r\nOld:{0}", epgEventCache.EPGList[indexPreviousEPG].ToStringShort()));
                                    epgEventCache.EPGList[indexPreviousEPG].StopTimeStampUTC = pfEvent.StartTimeStampUTC;
                                    LnLog(string.Format("\r\nNew:{0}", epgEventCache.EPGList[indexPreviousEPG].ToStringShort()));
                                }

                                // Update the EPG start time for current EPG, because the new one may be different
                                if (isLaterEPGTimeConsecutive == true)
                                {
                                    indexCurrentEPG = cachedEventIndex;
                                    int indexNextEPG = indexCurrentEPG + 1;
                                    // The follower's start time is only moved when the predecessor
                                    // was also adjusted in this pass, and
                                    // isLaterEPGTimeConsecutive guarantees indexNextEPG is inside
                                    // the list.
                                    if (epgEventCache.EPGList[indexNextEPG].StartTimeStampUTC != pfEvent.StopTimeStampUTC
                                        && isConsecutive == true)
                                    {
                                        LnLog(string.Format("Start time of next EPG is updated!\r\nOld:{0}", epgEventCache.EPGList[indexNextEPG].ToStringShort()));
                                        epgEventCache.EPGList[indexNextEPG].StartTimeStampUTC = pfEvent.StopTimeStampUTC;
                                        LnLog(string.Format("\r\nNew:{0}", epgEventCache.EPGList[indexNextEPG].ToStringShort()));
                                    }
                                }

                                // Resorting after the time changes keeps the cache ordered for the
                                // index lookups of the next poll.
                                epgEventCache.EPGList.Sort();
                            }
                            // else the cache needs no update. go for next event
                        }
                        // else the cache needs no update. go for next event
                    }
                }

                // Only a changed cache is written; the write is inside the try, so an exception
                // there returns Failed.
                if (updated == true)
                {
                    //serialize EPG data to a file (epgOutputFile) in XML format
                    DirectShowUtils.Instance().WriteXmlEPG(new FileInfo(epgOutputFile), epgEventCache);
                    return EITUpdateStatus.Updated;
                }
                else if (epgCounter > 0)
                {
                    // epgCounter also counts events dropped as outside the recording window.
                    Log(string.Format("Successfully processed {0} relevant P/F EPG events.", epgCounter));
                    return EITUpdateStatus.Processsed;
                }
                else
                {
                    LnLog("No relevant P/F EPG events.");
                    return EITUpdateStatus.ProcessedNoMatch;
                }
            }
            catch (Exception ex)
            {
                LnLog(string.Format("Encountered an exception in UpdateEITEPG.\r\n{0}", ex.ToString()));
                return EITUpdateStatus.Failed;
            }
            finally
            {
                LogLn("UpdateEITEPG DONE.");
            }
        }
        #endregion

        #region Abstract methods of parent class

        /// <summary>
        /// Not supported for DVB
        /// </summary>
        /// <returns></returns>
        public override CaptureDeviceVideoProperty GetCaptureDeviceVideoProperty(AnalogueVideoQuality avq)
        {
            return null;
        }

        /// <summary>
        /// Not supported for DVB
        /// </summary>
        /// <param name="avq"></param>
        /// <param name="lValue"></param>
        public override void SetCaptureDeviceVideoProperty(AnalogueVideoQuality avq, int lValue)
        {
            return;
        }
        /// <summary>
        /// A new two-element array is built on each read, so callers may change it without
        /// affecting later reads.
        /// </summary>
        public override AudioInput[] AvailableAudioInputs
        {
            get
            {
                AudioInput[] availableAudioInputs = new AudioInput[2];
                availableAudioInputs[0] = AudioInput.Stereo35mm;
                availableAudioInputs[1] = AudioInput.Tv;
                return availableAudioInputs;
            }
        }
        #endregion

        #region Private methods

        #region BuildCaptureGraph related

        protected virtual void Build247CaptureGraph()
        {
        }

        protected virtual void BuildSBECaptureGraph()
        {
        }

        /// <summary>
        /// Order matters: the network provider must reach the MPEG-2 demultiplexer before the
        /// demultiplexer's outputs are connected to the TIF and to the sections-and-tables filter.
        /// </summary>
        protected virtual void ConnectTVScanFilterGraph()
        {
            LnLog("ConnectTVScanFilterGraph...");

            // connect source, network provider (usually) and MPEG2 Demultiplexer
            this.TryConnectNetworkProviderToMSMPEG2Demux(false);

            // connect Demux output pin to TIF
            pDShowFactory.TryConnectMSMPEG2DemuxToTIF();

            // connect Demux output pin to Section and Tabes filter
            pDShowFactory.TryConnectMSMPEG2DemuxToSectionsAndTables();

            LogLn("ConnectTVScanFilterGraph done.");
        }
        #endregion

        protected virtual void PrepareFor247Capture()
        {
        }

        #region ScanAllTVChannels related

        /// <summary>
        /// Shuts down a failed scan: stops the graph, clears isScanningTv, releases the SI parser
        /// and the COM callback connection and then aborts the scan thread. Both
        /// OnServiceChangedThread and OnScanAllTVChannels call it, so it can run on the scan thread
        /// itself.
        /// </summary>
        protected virtual void HandleTvScanFailure(Exception ex)
        {
            try
            {
                LnLog("HandleTvScanFailure...");
                Log(string.Format("Exception: {0}", ex.ToString()));

                StopGraph();

                isScanningTv = false;
                this.DisposeDVBSIParser();
                this.DisposeCOMCallbackConnection();

                #region abort tvScanningThread
                try
                {
                    // When this runs on tvScanningThread, Abort raises ThreadAbortException in the
                    // current thread; the finally still calls OnFailure.
                    if (tvScanningThread != null)
                        tvScanningThread.Abort();
                }
                catch (Exception ex1)
                {
                    // A ThreadAbortException from aborting itself is expected and is not reported
                    // as a failure.
                    if (typeof(ThreadAbortException) != ex1.GetType())
                        HandleRecorderException(E_FAIL,
                            string.Format("Could not abort DVBCaptureGraph digital tv scanning thread!\r\n{0}", ex1.ToString()));
                }
                finally
                {
                    // OnFailure is reached only after the graph is stopped and the parser and COM
                    // callbacks are released, also when the scan thread aborts itself above.
                    this.OnFailure(ex);
                }
                #endregion

                LogLn("HandleTvScanFailure done.");
            }
            catch (ThreadAbortException) { }
            catch(Exception ex1)
            {
                // Catching ThreadAbortException above does not end the abort, which the runtime
                // raises again at the end of that catch; every other exception here is passed to
                // OnFailure.
                OnFailure(ex1);
            }
        }
        #endregion //ScanAllTVChannels related

        #region _DoRecord related
        /// <summary>
        /// The tuner-level registry value overrides the application-level one, and any value other
        /// than "TS", compared case-insensitively, means WTV. Example: application "ts" and tuner
        /// "Wtv" give WTV; application "ts" and no tuner value give TS; no values at all give WTV.
        /// </summary>
        protected virtual void DetermineRecordFormat()
        {
            LnLog("DetermineRecordFormat...");

            // Only ALROTIA and ALROTIAService are forced to WTV. Every other source reads the format
            // from the registry.
            if (DirectShowUtils.appSrc != ApplicationSource.ALROTIA &&
                DirectShowUtils.appSrc != ApplicationSource.ALROTIAService)
            {
                // read it from application-level registry
                string recordFlag = RegistryEditor.Instance().Read(Constants.REG_RECORD_FORMAT);
                // A missing application-level value falls back to WTV before the tuner level is
                // read.
                if (recordFlag == null)
                {
                    Log(string.Format("Could not find {0} in the application level registry!", Constants.REG_RECORD_FORMAT));
                    recordFormat = DTTRecordFormat.wtv;
                    recordFileExt = Constants.FILE_EXTENSION_WTV;
                }
                else
                {
                    Log(string.Format("Found {0} flag in the application level registry: [{1}]",
                        Constants.REG_RECORD_FORMAT, recordFlag));
                    if (recordFlag.ToUpper().Equals("TS"))
                    {
                        recordFormat = DTTRecordFormat.ts;
                        recordFileExt = Constants.FILE_EXTENSION_TS;
                    }
                    else
                    {
                        recordFormat = DTTRecordFormat.wtv;
                        recordFileExt = Constants.FILE_EXTENSION_WTV;
                    }
                }
                Log(string.Format("Application level flag: {0}. File ext: {1}",
                    System.Enum.GetName(typeof(DTTRecordFormat), recordFormat), recordFileExt));

                // read it from capture device-level registry
                string tunerRecordFlag = RegistryEditor.Instance().Read(captureDevice.FriendlyID, Constants.REG_RECORD_FORMAT);
                // A missing tuner-level value keeps the application-level result.
                if (tunerRecordFlag == null)
                {
                    Log(string.Format("Could not find {0} in the tuner level registry!", Constants.REG_RECORD_FORMAT));
                }
                else
                {
                    Log(string.Format("Found {0} flag in the tuner level registry: [{1}]",
                        Constants.REG_RECORD_FORMAT, tunerRecordFlag));
                    if (tunerRecordFlag.ToUpper().Equals("TS"))
                    {
                        recordFormat = DTTRecordFormat.ts;
                        recordFileExt = Constants.FILE_EXTENSION_TS;
                    }
                    else
                    {
                        recordFormat = DTTRecordFormat.wtv;
                        recordFileExt = Constants.FILE_EXTENSION_WTV;
                    }
                }
                Log(string.Format("Tuner level flag: {0}. File ext: {1}",
                    System.Enum.GetName(typeof(DTTRecordFormat), recordFormat), recordFileExt));
                Log(string.Format("Final {0} value: {1}. File ext = {2}", 
                    Constants.REG_RECORD_FORMAT, System.Enum.GetName(typeof(DTTRecordFormat), recordFormat), recordFileExt));
            }

            // enforce the format to be .wtv for live-capture
            else
            {
                // The two application sources excluded above always record WTV and never read the
                // registry.
                recordFormat = DTTRecordFormat.wtv;
                recordFileExt = Constants.FILE_EXTENSION_WTV;
            }
        }

        // retrieves subtitle format value
        protected void DetermineSubtitleFormat()
        {
            // Starts from the service's own subtitle type, so pDvbService must be set before this
            // runs. A global value of "0" disables subtitles and the tuner value is then not read;
            // otherwise a tuner value of "0" disables them, "bitmap" or "text" in any case select
            // that type, and any other tuner value gives none.
            LnLog("DetermineSubtitleFormat...");

            // by default we use the subtitle format based on broadcast station's settings
            SubtitleEncodingType fmt = pDvbService.SubtitleType;
            subtitleFormat = fmt;
            Log(string.Format("Default subtitile format: {0}", System.Enum.GetName(typeof(SubtitleEncodingType), fmt)));

            string subtitleValue = RegistryEditor.Instance().Read(Constants.REG_SubtitleEnable);
            if (subtitleValue != null && subtitleValue.Equals("0"))
            {
                Log("Subtitle is disabled on global level");
                subtitleFormat = SubtitleEncodingType.none;
            }
            else
            {
                string tunerSubtitleValue =
                    RegistryEditor.Instance().Read(captureDevice.FriendlyID, Constants.REG_SubtitleEnable);
                // A missing tuner value keeps the service's subtitle type.
                if (tunerSubtitleValue != null)
                {
                    if (tunerSubtitleValue.Equals("0"))
                    {
                        Log("Subtitle is disabled on tuner level");
                        subtitleFormat = SubtitleEncodingType.none;
                    }
                    else if (tunerSubtitleValue.Equals(
                        System.Enum.GetName(typeof(SubtitleEncodingType), SubtitleEncodingType.bitmap),
                        StringComparison.OrdinalIgnoreCase))
                    {
                        Log("Subtitle is set to bitmap on tuner level");
                        subtitleFormat = SubtitleEncodingType.bitmap;
                    }
                    else if (tunerSubtitleValue.Equals(
                        System.Enum.GetName(typeof(SubtitleEncodingType), SubtitleEncodingType.text),
                        StringComparison.OrdinalIgnoreCase))
                    {
                        Log("Subtitle is set to text on tuner level");
                        subtitleFormat = SubtitleEncodingType.text;
                    }
                    else
                    {
                        // Unrecognised tuner values disable subtitles rather than keeping the
                        // service's type.
                        Log("Subtitle is set to other values on tuner level");
                        subtitleFormat = SubtitleEncodingType.none;
                    }
                }
            }
        }

        /// <summary>
        /// Reconnects the demultiplexer's video output to a null renderer for the given encoding,
        /// used when probing services for HD. Only three application sources are accepted; others
        /// are reported with E_FAIL.
        /// </summary>
        protected virtual void RemoveAndConnectDTTScanFilters(VideoEncodingType vet)
        {
            switch (DirectShowUtils.appSrc)
            {
                case ApplicationSource.ALROTIAService:
                case ApplicationSource.OBLETRA:
                case ApplicationSource.CVLive:
                    break;
                default:
                    HandleRecorderException(E_FAIL,
                        "Detected invalid ApplicationSource value whilst building the graph!");
                    break;
            }

            // vidOutPinType starts as the MPEG-2 pin, so that pin is what remains set if the error
            // report for an unknown encoding returns.
            MPEG2_OUTPUT_PINS vidOutPinType = MPEG2_OUTPUT_PINS.VIDEO_MPEG2;
            if (vet == VideoEncodingType.h264)
            {
                vidOutPinType = MPEG2_OUTPUT_PINS.VIDEO_AVC;
            }
            else if (vet == VideoEncodingType.mpeg2)
            {
                vidOutPinType = MPEG2_OUTPUT_PINS.VIDEO_MPEG2;
            }
            else
            {
                HandleRecorderException(E_FAIL, "Detected invalid video encoding type!");
            }

            pDShowFactory.ConnectMPEG2DemuxToNullRenderer(captureDevice, vidOutPinType);
        }
        #endregion

        // dynamically set the hardware and driver
        protected virtual void AddBDASource()
        {
            pDShowFactory.AddBDASource(captureDevice);
        }
        protected virtual void AddBDAReceiver()
        {
            pDShowFactory.AddBDAReceiver(captureDevice);
        }

        // put device-indepedent code here
        protected virtual void AddAndInitNetworkProvider()
        {
        }

        /// <summary>
        /// Reacts to a service-changed callback at most once per tune request: nothing happens
        /// before a request is sent or after the event was handled. The SI parsing runs on a new
        /// thread, so this handler returns without waiting for it.
        /// </summary>
        protected override void OnServiceChanged(AutoResetEvent pScanNextTvChannelEvent)
        {
            LnLog("OnServiceChanged...");
            if (this.channelRequestSent == false)
            {
                Log("Tuner request not sent! Ignore it.");
            }
            else if (this.isServiceChangedEventHandled == true)
                Log("SERVICE_CHANGED_EVT was processed for current channel number!");
            else
            {
                isServiceChangedEventHandled = true;
                Thread tmpThread = ThreadFactory.CreateThread(new ParameterizedThreadStart(this.OnServiceChangedThread));
                tmpThread.Name = "OnServiceChangedThread";
                tmpThread.Start(pScanNextTvChannelEvent);
                LogLn("OnServiceChanged done.");
            }
        }

        /// <summary>
        /// Runs the parser's channel scan and then signals the event that the scan thread waits on
        /// for this frequency. A null parser is reported with error code -2147467262 and, like any
        /// other exception, handed to HandleTvScanFailure.
        /// </summary>
        protected void OnServiceChangedThread(Object dvbtChannelScanEvent)
        {
            try
            {
                LnLog("OnServiceChangedThread...");

                if(pDvbSIParser == null)
                    HandleRecorderException(-2147467262, "pDvbSIParser interface has a NULL reference");

                pDvbSIParser.ScanDVBChannels();

                // The argument is the AutoResetEvent passed through the thread start; signalling
                // it lets one waiting WaitForChannelScanToFinish call return true.
                if (false == (dvbtChannelScanEvent as AutoResetEvent).Set())
                    Log("Could not set pScanNextTvChannelEvent to signaled");

                LogLn("OnServiceChangedThread done.");
            }
            catch (Exception ex)
            {
                this.HandleTvScanFailure(ex);
            }
        }

        /// <summary>
        /// TV channel scan.
        /// </summary>
        /// <param name="channelScan">Object containing full path to the .xml file which defines a list of frequencies/transponders.</param>
        protected virtual void OnScanAllTVChannels(Object channelScan)
        {
            // Body of the scan thread: tries each transponder, reports up to 70 percent progress,
            // then probes HD channels, saves the channel list and raises the end event with 1 when
            // content was saved and 0 otherwise. The finally block always closes the COM
            // connection, the event and the parser and clears pDvbChannel and isScanningTv.
            int i;
            List<Transponder> pFrequencyList = null;
            string fullPathToFrequencyXmlFile = null;
            ushort currentBackwardChannelIndex;
            AutoResetEvent pScanNextTvChannelEvent = null;

            FileInfo pathFullToChannelXmlFI = null;
            bool saveScannedContent;
            bool noScannedContentSaved = false;
            Exception ex1 = null;

            try
            {
                LnLog("OnScanAllTVChannels...");

                // The argument must be the TunerScanObject built by ScanTunerServices.
                pScanNextTvChannelEvent = (channelScan as TunerScanObject).ScanNextTvChannelEvent;
                fullPathToFrequencyXmlFile = (channelScan as TunerScanObject).FullPathToFrequencyXmlFile;
                Log(string.Format("fullPathToFrequencyXmlFile: {0}",
                    fullPathToFrequencyXmlFile == null ? "Not found" : fullPathToFrequencyXmlFile));

                // DVB-T module is running
                isTunedToAChannel = false;

                // All networks found during the scan collect in this new DvbChannel through
                // pDvbChannel, which the summary, HD detection and save steps read.
                DvbChannel tmpDS = new DvbChannel();
                pDvbChannel = tmpDS;
                tmpDS.DvbChannelLog = tunerLog;

                int currentPercentageDone = 0;
                currentBackwardChannelIndex = 0;

                pFrequencyList = GetTransponderList(fullPathToFrequencyXmlFile);
                // The number of frequencies actually scanned comes from GetNumberOfChannelToScan,
                // so it can differ from the number of transponders in the list.
                int totalFrequencies = pDShowFactory.DShowUtility.GetNumberOfChannelToScan(pFrequencyList.Count);
                Log(string.Format("totalFrequencies: {0}", totalFrequencies.ToString()));

                // if scanning fails on a frequency, retry with the frequency offset added and subtracted
                int incrementFrequency = GetFrequencyOffsetValue();

                // Each pass sleeps 200 ms before tuning the next transponder.
                for (i = 0; i < totalFrequencies; i++)
                {
                    LnLog(string.Format("DVB scan: {0}, {1}% done.", i.ToString(), currentPercentageDone.ToString()));
                    Thread.Sleep(200);
                    // The index is raised before each try and lowered again when the frequency
                    // yields nothing, so it advances only for frequencies where scanning finished.
                    currentBackwardChannelIndex++;
                    int frequency = pFrequencyList[i].Frequency;
                    int scanFailureNumber = 0;
                    bool scanFinished;

                    #region Try multiple offset on error
                    // With an offset d and base frequency f, the tries run at f, then f plus d,
                    // then f minus d, and the loop ends after the third failure. Example: f =
                    // 500000 and d = 100 tries 500000, 500100 and 499900 kHz; after three failures
                    // the list entry is left at 499900. With d = 0 only one try is made.
                    do
                    {
                        Log(string.Format("# Try {0} KHz...", pFrequencyList[i].Frequency));
                        scanFinished = ScanOneDVBChannel(currentBackwardChannelIndex, pFrequencyList[i], pScanNextTvChannelEvent);
                        if (scanFinished == true)
                        {
                            break;
                        }

                        scanFailureNumber++;
                        Log(string.Format("Error locking channel. scanFailureNumber: {0}", scanFailureNumber.ToString()));
                        if (incrementFrequency > 0)
                        {
                            Log(string.Format("# Nothing found on {0} KHz.", pFrequencyList[i].Frequency));
                            int offset;
                            
                            if (scanFailureNumber == 1)
                            {
                                offset = incrementFrequency;
                            }
                            else
                            {
                                offset = -1 * incrementFrequency;
                            }
                            pFrequencyList[i].Frequency = offset + frequency;
                        }
                    }
                    while (isStopping == false && (scanFailureNumber < 3) && (incrementFrequency > 0));
                    #endregion

                    // A stop request ends the frequency loop at once, after finishing the current
                    // frequency.
                    if (isStopping == true)
                    {
                        break;
                    }
                    if (scanFinished == false)
                    {
                        currentBackwardChannelIndex--;
                    }
                    // Frequency scanning covers the range 0 to 70 percent; with 20 frequencies,
                    // the tenth gives 10 / 20 × 70 = 35.
                    currentPercentageDone = Convert.ToInt16((double)(i + 1) / (double) totalFrequencies * 70);
                    this.OnEvent(CaptureGraph.DIGITALTV_SCANNING_PROGRESS, currentPercentageDone, this.numScannedChannel);
                }

                StopGraph();

                // An interrupted scan saves nothing; the return still passes through the finally,
                // which reports result 0.
                if (isStopping == true)
                {
                    noScannedContentSaved = true;
                    Log("DVB channel scan is interrupted.");
                    return;
                }

                #region summary
                if (pDvbChannel != null)
                {
                    LnLog("************************************************************");
                    Log("*******\t\t\t\t\t\t     *******");
                    Log("*******\t\t\tScan Summary\t\t     *******");
                    Log("*******\t\t\t\t\t\t     *******");
                    LogLn("************************************************************");
                    for (int index = 0; index < pDvbChannel.DvbNetworks.Count; index++)
                    {
                        if (pDvbChannel.DvbNetworks[index] != null)
                        {
                            Log("======================================================================================================");
                            Log(pDvbChannel.DvbNetworks[index].ToString());
                            LogLn("======================================================================================================");
                        }
                    }
                }
                #endregion

                // Content is saved only when a DvbChannel exists and its IsValid returns true.
                saveScannedContent = pDvbChannel != null && pDvbChannel.IsValid() ? true : false;
                LnLog(string.Format("saveScanContent: {0}", saveScannedContent.ToString()));

                // count DVB channel
                String copyOfFileName = fullPathToFrequencyXmlFile == null ? null :
                        System.IO.Path.GetFileNameWithoutExtension(fullPathToFrequencyXmlFile);
                // The channel file name is derived from the frequency file's name without
                // extension, or from null when no frequency file was given.
                pathFullToChannelXmlFI = GetTunerChannelXmlFile(copyOfFileName);

                // Only a successful scan probes HD channels, sets the per-tuner scan flag to "1"
                // and overwrites the channel XML.
                if (saveScannedContent == true && !isStopping)
                {
                    // detect HD channels
                    DetectHDChannels();

                    // add per-tuner capability
                    RegistryEditor.Instance().Write(captureDevice.FriendlyID, Constants.REG_TUNER_FREEVIEW_SCAN, "1");
                    RegistryEditor.Instance().CheckAndWriteScanFlag(System.Enum.GetName(typeof(CV_TUNER), captureDevice.Name));

                    this.SaveScannedChannels(pathFullToChannelXmlFI);
                }
                else
                {
                    // if we didn't scan any, we make the count number to be zero
                    // but if Channel.xml exist before scan, we will find the number since we didn't save it to the xml file
                    RegistryEditor.Instance().Write(captureDevice.FriendlyID, Constants.REG_TUNER_FREEVIEW_SCAN,
                        (pathFullToChannelXmlFI.Exists) ? "1" : "0");
                    Log(string.Format("Found last channel xml: {0}", pathFullToChannelXmlFI.Exists.ToString()));
                    // Without saved content the scan flag reflects whether an earlier channel file
                    // is still present, and the end event reports 0.
                    noScannedContentSaved = true;
                }

                // 100 percent is reported only when the scan reached its end without interruption
                // or exception.
                this.OnEvent(CaptureGraph.DIGITALTV_SCANNING_PROGRESS, 100, numScannedChannel);
                LogLn("OnScanAllTVChannels(): DVB TV scanning is completed.");
            }
            catch (ThreadAbortException) { }
            catch (Exception ex)
            {
                ex1 = ex;
                this.HandleTvScanFailure(ex1);
            }
            finally
            {
                try
                {
                    this.DisposeCOMCallbackConnection();
                    Log("COM call back connection is closed.");

                    if (pScanNextTvChannelEvent != null)
                    {
                        pScanNextTvChannelEvent.Close();
                        Log("pScanNextTvChannelEvent is closed");
                    }

                    DisposeDVBSIParser();

                    pDvbChannel = null;

                    isScanningTv = false;

                    // The flag is only set on the interrupt and no-content paths, so an exception
                    // path reports 1.
                    int iResult = (noScannedContentSaved == true ? 0 : 1);

                    this.OnEvent(CaptureGraph.END_OF_DIGITALTV_SCANNING, (iResult), captureDevice.FriendlyID);
                    LogLn("OnScanAllTVChannels done.");
                }
                catch (Exception ex2)
                {
                    ex1 = ex2;
                    this.HandleTvScanFailure(ex1);
                }
            }
        }

        /// <summary>
        /// Probes every visible service that is not already marked HD by rebuilding the scan
        /// filters for its encoding and calling DetectHDChannel on it. Progress maps onto
        /// scanPerDone to scanPerDone plus scanRatio of the whole scan.
        /// </summary>
        protected void DetectHDChannels(
            double scanPerDone,
            double scanRatio)
        {
            LnLog("DetectHDChannels...");
            int txFoundCount = pDvbChannel.DvbNetworks.Count;
            Log(string.Format("Found DVB network: {0}", txFoundCount.ToString()));
            int totalChannel = pDvbChannel.TotalSubChannelsVisible;
            Log(string.Format("Total visible DVB service: {0}", totalChannel.ToString()));

            // The counter counts every visible service, including those already marked HD, so
            // progress matches TotalSubChannelsVisible.
            int hdDetectionCounter = 0;
            for (int ii = 0; ii < pDvbChannel.DvbNetworks.Count; ii++)
            {
                if (isStopping == true)
                {
                    Log("DVB channel scan is interrupted.");
                    break;
                }
                LnLog("Current network...");
                DvbNetwork pDN = pDvbChannel.DvbNetworks[ii];
                if (pDN == null)
                {
                    continue;
                }

                int foundFrequency = pDN.Frequency;
                Log(string.Format("{0}, {1}...", pDN.NetworkName, foundFrequency.ToString()));

                for (int j = 0; j < pDN.DvbServices.Count; j++)
                {
                    LnLog("Current DVB service...");
                    DvbService tmpDS = pDN.DvbServices[j];

                    if (!tmpDS.IsVisible)
                        continue;

                    Log(string.Format("'{0}' is visible...", tmpDS.ServiceName));

                    if (!tmpDS.Video.IsHighDefVideo)
                    {
                        // detect video encoding type and construct directshow filter graph
                        RemoveAndConnectDTTScanFilters(tmpDS.Video.VideoEncoding);

                        // pDvbService receives a clone of the service being probed, so later reads
                        // of pDvbService see this service rather than the scanned list entry.
                        pDvbService = tmpDS.Clone();

                        this.DetectHDChannel(tmpDS);
                    }

                    hdDetectionCounter++;

                    // Example with arguments 0.8 and 0.2 and 10 visible services: after the fifth,
                    // (5 / 10 × 0.2 + 0.8) × 100 = 90 percent.
                    int percentDone = (int)(((double)hdDetectionCounter / totalChannel * scanRatio + scanPerDone) * 100);
                    Log(string.Format("DVB scan progress: {0}", percentDone.ToString()));
                    this.OnEvent(CaptureGraph.DIGITALTV_SCANNING_PROGRESS, percentDone, this.numScannedChannel);
                }
            }
            LogLn("DetectHDChannels DONE.");
        }

        /// <summary>
        /// Picks the progress range for HD probing by country code; any code other than the three
        /// listed is reported with E_FAIL.
        /// </summary>
        protected virtual void DetectHDChannels()
        {
            int countryCode = DirectShowUtils.Instance().CVCultureInfo.CountryCode;
            switch(countryCode)
            {
                case 44://UK
                    // For code 44 probing runs only when the device supports DVB-T2 or DVB-S;
                    // otherwise no service is probed.
                    if (captureDevice.SupportDVBT2 || captureDevice.SupportDVBS)
                    {
                        DetectHDChannels(0.8, 0.2);
                    }
                    break;
                // Codes 61 and 64 always probe, with progress running from 70 to 100 percent.
                case 61:
                case 64:
                    DetectHDChannels(0.7, 0.3);
                    break;
                default:
                    HandleRecorderException(E_FAIL,
                        "Detected unsupported country code!");
                    break;
            }
        }

        /// <summary>
        /// Serialize scanned digital TV channels to an XML file.
        /// </summary>
        /// <param name="pathFullToChannelXmlFI">File to write the scanned digital TV channels to.</param>
        protected virtual void SaveScannedChannels(FileInfo pathFullToChannelXmlFI)
        {
            // Replaces the channel XML with the serialized pDvbChannel. Exceptions are only
            // logged, so a failed save leaves no file, or the old file already deleted, without
            // telling the caller.
            LnLog("SaveScannedChannels...");
            Log(string.Format("pathFullToChannelXmlFile: {0}", pathFullToChannelXmlFI.FullName));
            TextWriter dataWriter = null;
            try
            {
                // Delete old content!!
                if (pathFullToChannelXmlFI.Exists)
                {
                    // Resetting the attributes to Archive clears flags such as read-only before
                    // the delete.
                    pathFullToChannelXmlFI.Attributes = FileAttributes.Archive;
                    pathFullToChannelXmlFI.Delete();
                }

                XmlSerializer dataSerializer = new XmlSerializer(typeof(DvbChannel));
                // CreateNew fails if the file still exists, which is why the old file is deleted
                // first.
                dataWriter = new StreamWriter(new FileStream(pathFullToChannelXmlFI.FullName, FileMode.CreateNew, FileAccess.Write, FileShare.None));

                //serialize object pDvbChannel to a file (pathFullToChannelXmlFile) serialized in XML format
                dataSerializer.Serialize(dataWriter, pDvbChannel);
                Log(string.Format("Saved to: {0}.", pathFullToChannelXmlFI.FullName));
                // The writer is set to null after closing so the finally block does not close it a
                // second time.
                if (dataWriter != null)
                {
                    dataWriter.Close();
                    dataWriter = null;
                }
            }
            catch (Exception ex)
            {
                Log(string.Format("Encountered an exception SaveScannedChannels.\r\n{0}", 
                    ex.ToString()));
            }
            finally
            {
                if (dataWriter != null)
                    dataWriter.Close();
                LogLn("SaveScannedChannels done.");
            }
        }

        /// <summary>
        /// Blocks until OnServiceChangedThread signals the event or the timeout from
        /// GetDVBScanTimeOutValue passes; a successful wait resets the AutoResetEvent for the next
        /// frequency. With the value 0 returned by this class, the call only checks the current
        /// state and does not wait.
        /// </summary>
        protected bool WaitForChannelScanToFinish(AutoResetEvent pScanNextTvChannelEvent)
        {
            LnLog("WaitForChannelScanToFinish (blocked)...");
            int dwMilliseconds = GetDVBScanTimeOutValue();
            Log(string.Format("wait time out value: {0}", dwMilliseconds.ToString()));
            if (false == pScanNextTvChannelEvent.WaitOne(dwMilliseconds, false))
            {
                Log("WaitForChannelScanToFinish (unblocked). Times out!!");
                return false;
            }
            else
            {
                Log("WaitForChannelScanToFinish (unblocked). Received a signal.");
                return true;
            }
        }

        protected virtual unsafe int CreateDVBTuneRequest(ExTuneRequest* pExTuneRequest, DvbService pDS)
        {
            return E_FAIL;
        }

        protected bool IsPESDvbSubtitle()
        {
            return false;
        }

        /// <summary>
        /// add subtitle output pin filter if not so
        /// </summary>
        protected void CheckAndConnectSubtitleFilters()
        {
            // For no DVB subtitles, the teletext action decides: decode connects the teletext
            // subtitle filters, dump adds the full WTV subtitle filters only for WTV recordings.
            // Bitmap subtitles also get the WTV filters only for WTV recordings; text and other
            // values connect nothing. The TIF and SAT are reconnected in every case.
            LnLog("CheckAndConnectSubtitleFilters...");

            switch (subtitleFormat)
            {
                case SubtitleEncodingType.none:
                    switch (teletextAction)
                    {
                        case DVBTTeletextAction.decode:
                            ConnectDVBTTeletextSubtitleFilters1();
                            break;
                        case DVBTTeletextAction.dump:
                            if (this.recordFormat == DTTRecordFormat.wtv)
                            {
                                ConnectDVBTSubtitleFiltersFullWTV();
                            }
                            break;
                        case DVBTTeletextAction.none:
                            // shouldn't be the case here, because the default value for the enum member is DVBTTeletextAction.dump
                            Log("No DVB teletext decoding or dumping.");
                            break;
                        default:
                            Log("Invalid teletext action detected.");
                            break;
                    }
                    break;

                case SubtitleEncodingType.bitmap:
                    if (this.recordFormat == DTTRecordFormat.wtv)
                    {
                        ConnectDVBTSubtitleFiltersFullWTV();
                    }
                    break;

                default:
                    Log("Subtitle is disabled or capturing TS file.");
                    break;
            }

            // using latest TIF, SAT and Vendor Decoder will produce error "VFW_E_PIN_ALREADY_CONNECTED (0x80040211)"
            pDShowFactory.ReConnectTIFAndSAT();

            LogLn("CheckAndConnectSubtitleFilters done.");
        }

        // detects initial file size
        protected void DetectInitialFileSize(object initialFileSize)
        {
            // Waits 5 seconds after start and then stores the capture file's length in the MyInt
            // passed in, so the caller reads the value from that object. Any error, such as a
            // missing file, goes to OnFailure.
            try
            {
                LnLog("DetectInitialFileSize...");

                Thread.Sleep(5000);

                FileInfo fileInfo = new FileInfo(captureFilename);
                MyInt pInt = initialFileSize as MyInt;
                pInt.Value = fileInfo.Length;
                Log(string.Format("Detected initial file size: {0}", pInt.Value.ToString()));
                LogLn("DetectInitialFileSize done.");
            }
            catch (Exception e)
            {
                OnFailure(e);
            }
        }

        protected void ConnectToAudioFileSink()
        {
            // The audio file sits next to the capture file with the same base name and an ".mpa"
            // extension; "D:\rec\show.wtv" gives "D:\rec\show.mpa".
            LnLog("ConnectToAudioFileSink...");

            // construct audio file name
            string audioFileName = System.IO.Path.GetDirectoryName(captureFilename) + "\\" +
                System.IO.Path.GetFileNameWithoutExtension(captureFilename) + ".mpa";

            Log(string.Format("audioFileName: [{0}].", audioFileName));
            // The file writer must be in the graph before the tee's output can be connected to it.
            pDShowFactory.AddCVFileWriter(audioFileName);
            pDShowFactory.TryConnectInfiniteTee3ToCVFileWriter(false);
        }

        /// <summary>
        /// Returns false when no service is set, without calling into its video data.
        /// </summary>
        protected bool IsH264Video()
        {
            return (pDvbService != null && pDvbService.Video.IsAVCEncoded()) ? true : false;
        }

        /// <summary>
        /// Safe to call repeatedly: the parser is disposed only when present and the field is
        /// cleared afterwards.
        /// </summary>
        protected void DisposeDVBSIParser()
        {
            if (pDvbSIParser != null)
            {
                pDvbSIParser.Dispose();
                pDvbSIParser = null;
            }
        }

        protected virtual void TryConnectNetworkProviderToMSMPEG2Demux(bool viaInfiniteTee)
        {
        }

        /// <summary>
        /// Returns null in this class; OnScanAllTVChannels reads Count from the result, so an
        /// override must supply a list.
        /// </summary>
        protected virtual List<Transponder> GetTransponderList(string fullPathToFrequencyXmlFile)
        {
            return null;
        }

        /// <summary>
        /// 0 here means OnScanAllTVChannels makes a single try per frequency.
        /// </summary>
        protected virtual int GetFrequencyOffsetValue()
        {
            return 0;
        }

        protected virtual FileInfo GetTunerChannelXmlFile(string frequencyXmlFile)
        {
            return null;
        }

        protected virtual DvbNetwork GetDVBNetwork(Transponder transponder)
        {
            return null;
        }

        protected virtual DvbService GetDVBService(ICVTunerInput tunerInput)
        {
            return null;
        }

        protected virtual void ValidateDVBChannel()
        {
        }

        protected virtual int GetDVBScanTimeOutValue()
        {
            return 0;
        }

        #endregion //Private methods

        #region Fields

        /// <summary>
        /// Connection point field; no method in this class assigns or reads it.
        /// </summary>
        protected IConnectionPoint pConnectionPtr = null;

        /// <summary>
        /// Set at the start of each scan thread and cleared in its finally, so it only holds data
        /// while a scan runs.
        /// </summary>
        protected DvbChannel pDvbChannel = null;
        /// <summary>
        /// Shared by ScanEITEPG, InitEITEPG and UpdateEITEPG; InitEITEPG loads it only while it is
        /// null.
        /// </summary>
        protected XmlEPG epgEventCache = null;
        /// <summary>
        /// Cleared by nothing in this class; once set by OnServiceChanged, later service-changed
        /// callbacks are ignored until other code resets it.
        /// </summary>
        protected bool isServiceChangedEventHandled = false;
        /// <summary>
        /// OnServiceChanged ignores callbacks while this is false.
        /// </summary>
        protected bool channelRequestSent = false;
        private bool isDisposed = false;
        #endregion

        /// <summary>
        /// Only suppresses finalization; no resources are released here.
        /// </summary>
        public void Dispose()
        {
            System.GC.SuppressFinalize(this);
        }
    }
}

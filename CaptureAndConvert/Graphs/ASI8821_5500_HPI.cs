/*
 * Drives an ASI8821 DAB tuner through the Module1 HPI functions, both to scan multiplexes into an
 * XML_DABMultiplex and to stop captures. Build and BuildTunerScanGraph move graphState from Init
 * through Building to Built. ScanTunerServices starts a background thread, and ScanOneDABMux tunes
 * one frequency, waits for lock, reads names and services, reports progress through OnEvent and
 * adds the mux to pDABMuxXML. SaveChannelScanData then writes that document to disk.
 * HandleDABRecorderException marks the graph Error and throws, and Dispose closes the mixer, then
 * the adapter, then the subsystem.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Xml.Serialization;
using CaptureAndConvert.Utilities;
using System.IO;

namespace CaptureAndConvert.Graphs
{
    //
    // ASI8821 tuner device
    //
    public partial class ASI8821_5500_HPI: CaptureGraph
    {
        #region class members

        /// <summary>
        /// Looked up by raw band index in GetTunerBandDescription and WaitForTunerBandChangeTo.
        /// Index 0 is "invalid", and with 11 entries any index above 10 throws
        /// IndexOutOfRangeException.
        /// </summary>
        private static string[] band_names = new string[] { "invalid", 
                                                            "AM",      
                                                            "FM",      
                                                            "NTSC_M",  
                                                            "FM2",     
                                                            "Aux",     
                                                            "PAL_BG",  
                                                            "PAL_I",   
                                                            "PAL_DK",	
                                                            "Secam_L",  
                                                            "DAB"};

        private static string[] tuner_mode_RSS = new string[] { "HPI_TUNER_MODE_RSS_DISABLE",
                                                                  "HPI_TUNER_MODE_RSS_ENABLE"};
        private static string[] tuner_mode_RDS = new string[] { "HPI_TUNER_MODE_RDS_DISABLE",
                                                                  "HPI_TUNER_MODE_RDS_RDS",
                                                                  "HPI_TUNER_MODE_RDS_RBDS"};


        /// <summary>
        /// Unmanaged subsystem handle, null after construction. Dispose closes the mixer and
        /// adapter and frees the subsystem only when it is non-null.
        /// </summary>
        unsafe private hpi_hsubsys* hSubSys;
        /// <summary>
        /// Mixer handle and adapter index that Dispose passes to HPI_MixerClose and
        /// HPI_AdapterClose.
        /// </summary>
        private uint hMixer;
        private ushort wAdapterIndex;
        private bool isDisposed;
        /// <summary>
        /// Target for scanned multiplexes. It is null after construction, yet ScanOneDABMux calls
        /// AddDABMux on it and SaveChannelScanData serializes it, so it must be assigned before a
        /// scan.
        /// </summary>
        XML_DABMultiplex pDABMuxXML;
        /// <summary>
        /// When non-null, StopCapture delegates to its StopRecord instead of stopping the graph
        /// itself.
        /// </summary>
        ASI8821_5500_ASX_Recorder recorder;
        #endregion

        #region Constructor

        /// <summary>
        /// bConstructed turns true only after every step succeeds. If any step throws, the finally
        /// block disposes the half-built object and the exception still propagates to the caller.
        /// </summary>
        unsafe public ASI8821_5500_HPI(CaptureDevice device) :
            base(device, TunerInput.DABT)
        {
            bool bConstructed = false;
            try
            {
                //
                // Unmanaged member variables;
                //
                this.hSubSys = (hpi_hsubsys*)0;
                this.hMixer = 0;
                this.wAdapterIndex = 0;

                //
                // Managed member variables
                //
                this.isDisposed = false;
                pDABMuxXML = null;
                recorder = null;

                // WTV is the default output extension, and it is appended to the capture file name
                // below.
                recordFileExt = Constants.FILE_EXTENSION_WTV;
      
                //
                // for TV tuner capture, WTV output is used by default.
                //
                byte friendlyKey = this.captureDevice.FriendlyID;
                // The base name is the device name, the friendly id in brackets, and the
                // extension, so a device "Tuner" with id 2 gives "Tuner[2]" followed by the
                // extension. GetFullPathToDefaultCaptureFile turns that into a full path.
                this.captureFilename = this.pDShowFactory.DShowUtility.
                    GetFullPathToDefaultCaptureFile(this.captureDevice.Name.ToString()+"["+friendlyKey.ToString()+"]"+recordFileExt);
                bConstructed = true;
            }
            finally
            {
                // Dispose releases whatever was set before the failure; the exception is not
                // swallowed.
                if (!bConstructed)
                {
                    this.Dispose();
                }
            }
        }
        #endregion

        #region Abstract Method Overrides
        //
        // Build the TS capture graph
        //
        public override void Build()
        {
            LnLog("ASI8821_5500_HPI::Build...");
            // HandleDABRecorderException always throws, so a non-Init state sets graphState to
            // Error and nothing below runs.
            if (this.graphState != GraphState.Init)
            {
                this.HandleDABRecorderException(Messages.InvalidBuildState);
            }
            this.graphState = GraphState.Building;
            // The stream is connected before InitDABTuner. If either call throws, graphState stays
            // Building unless the error came through HandleDABRecorderException.
            this.ConnectSBECaptureStream();
            this.InitDABTuner();
            this.graphState = GraphState.Built;
            LogLn("ASI8821_5500_HPI::Build done.");
        }

        //
        // Build DAB tuner mux/audio service scan graph
        //
        public override void BuildTunerScanGraph()
        {
            // Same state checks as Build, but only the tuner is set up; no capture stream is
            // connected.
            LnLog("BuildTunerScanGraph...");
            if (this.graphState != GraphState.Init)
            {
                this.HandleDABRecorderException(Messages.InvalidBuildState);
            }
            this.graphState = GraphState.Building;
            this.InitDABTuner();
            this.graphState = GraphState.Built;
            LogLn("BuildTunerScanGraph done.");
        }

        public override void ScanTunerServices(string fullPathToFrequencyXmlFile)
        {
            LnLog("ASI8821_5500_HPI::ScanTunerServices...");
            // The scan flag and counter are set before the thread check, so they take effect even
            // when no new thread is started.
            this.isScanningTv = true;
            // The event is handed to OnScanAllAudioServices as the thread's start parameter.
            AutoResetEvent pScanNextTvChannelEvent = new AutoResetEvent(false);
            this.numScannedChannel = 0;
            // A new scan thread is started only if there is none or the current one is no
            // longer alive, so a second call during a running scan starts nothing.
            if ((null == this.tvScanningThread) ||
               (!this.tvScanningThread.IsAlive))
            {
                this.tvScanningThread =
                    ThreadFactory.CreateThread(new ParameterizedThreadStart(this.OnScanAllAudioServices));
                this.tvScanningThread.Name = "DAB Channel Scan Thread";
                this.tvScanningThread.Start(pScanNextTvChannelEvent);

                this.Log(String.Format("{0} is started", this.tvScanningThread.Name));
            }
        }

        //
        // Stop the graph.
        //
        public override unsafe void StopCapture()
        {
            LnLog("ASI8821_5500_HPI::StopCapture...");

            Exception ex = null;
            // The field is read once into a local, so the null check and the StopRecord call use
            // the same instance.
            ASI8821_5500_ASX_Recorder recorder = this.recorder;

            if (recorder != null)
            {
                recorder.StopRecord();
            }
            else
            {
                if ((DirectShowUtils.appSrc == ApplicationSource.ALROTIAService) ||
                    ((DirectShowUtils.appSrc == ApplicationSource.OBLETRA) ))
                {
                    // The SBE recording is stopped only for the two listed application sources
                    // with WTV format. An exception from it is logged and kept, so StopGraph below
                    // still runs.
                    if (this.recordFormat == DTTRecordFormat.wtv)
                    {
                        try
                        {
                            this.pDShowFactory.StopSBERecord();
                        }
                        catch (Exception exp)
                        {
                            ex = exp;
                            this.Log(String.Format("Encountered an exception in StopCapture\r\n{0}", ex.ToString()));
                        }
                    }
                }
      
                this.StopGraph();
            }
           
            //
            // Record the tick time when the recording is stopped,
            //
            this.stopRecordingTimeTick = System.DateTime.Now.Ticks;
            this.isCapturing = false;
            LogLn("ASI8821_5500_HPI::StopCapture done.");
        }

        #endregion

        #region Utilities

        /// <summary>
        /// Returns false when tuning fails, no lock is found, the mux name or service count is
        /// missing, or no services remain after validation. It returns true otherwise, even when
        /// AddDABMux reports failure. The runtime re-raises a caught ThreadAbortException at the
        /// end of its catch block.
        /// </summary>
        protected unsafe bool ScanOneDABMux(uint hTuner, 
                                                      int channelNumber, 
                                                      double progressRatio,
                                                      uint frequency, 
                                                      AutoResetEvent pScanNextTvChannelEvent)
        {
            try {

                LnLog("ScanOneDABMux...");

                this.Log(String.Format("channel number: {0}, frequency: {1}",
                                        channelNumber, frequency));
                this.Log(String.Format("progressRatio: {0}", progressRatio));

                DABMultiplex mux = null;

                //
                // Set tuner to specified frequency.
                //
                ushort wError = 0;
                uint dwServiceCount = 0;

                wError = Module1.HPI_Tuner_SetFrequency(this.hSubSys, hTuner, frequency);
                if(wError > 0)
                {
                    this.LogError(wError, "HPI_Tuner_SetFrequency failed!");
                    return false;
                }

                // Waits 2 s after retuning before checking the lock.
                Thread.Sleep(2000);
                
                // With 3 attempts the overload makes at most 2 lock checks, with 2 s pauses after
                // failures.
                if (!this.LockAndCheckSignal(hTuner, 3))
                {
                    return false;
                }

                //
                // Create a new DAB MUX object
                //
                mux = new DABMultiplex();
                mux.Frequency = frequency;
                mux.MuxNumber = channelNumber;
                mux.MuxName = this.GetDABMultiplexName(hTuner);

                // A null name, or below a service count of 0, abandons this frequency without
                // adding anything.
                if (null == mux.MuxName)
                {
                    return false;
                }
                
                dwServiceCount = this.GetNumberOfAudioServices(hTuner);
               
                if (0 == dwServiceCount)
                {
                    return false;
                }

                // Services are selected by 0-based index i but numbered i + 1. A failure on one
                // service skips only that service.
                for (uint i = 0; i < dwServiceCount; i++)
                {
                    this.LnLog(String.Format("audio service[{0}]: Scan DAB service...", i));

                    wError = Module1.HPI_Tuner_SetDabAudioService(this.hSubSys, hTuner, i);
                    if (wError > 0)
                    {
                        this.LogError(wError, "HPI_Tuner_SetDabAudioService failed!");
                        continue;
                    }
               
                    // Waits 1 s after selecting a service before reading its name.
                    Thread.Sleep(1000);

                    string name = this.GetAudioServiceName(hTuner, i);
                    if (null == name)
                    {
                        continue;
                    }
               
                    // The DAB info string is used only as a presence check and for logging.
                    string dabInfo = GetDABInfo(hTuner); 
                    if (null == dabInfo)
                    {
                        this.LnLog(string.Format("audio service[{0}]: failed to get audio data!",
                                               i));
                        continue;
                    }
                    //
                    // Create DAB Radio object
                    //
                    DABService radio = new DABService();
                    radio.DABMultiplex = mux;
                    radio.ServiceNumber = (int)i + 1;
                    radio.ServiceName = name;
                    this.Log(String.Format("audio service[{0}]: {1}, {2}",
                                                   i, radio.ServiceName, dabInfo));

                    radio.DetectDvbServiceVisibility();
                    mux.DABServices.Add(radio);
                    Thread.Sleep(200);
                    // Overall progress is (1/N)·(i/count) + progressRatio, truncated to a whole
                    // percent, where N is the number of channels to scan. With N = 4,
                    // progressRatio 0.25, count 5 and i = 2: (0.25·0.4 + 0.25)·100 = 35.
                    int percentage = (int)(((1.0 / this.pDShowFactory.DShowUtility.GetNumberOfChannelToScan(TunerInput.DABT)) *
                                        ((double)i / dwServiceCount) + progressRatio) * 100);

                    // The counter grows once per service added across the whole scan, not once per
                    // mux.
                    int numScannedChannel = ++this.numScannedChannel;
                    this.Log(String.Format("numScannedChannel: {0}, percentage: {1}", numScannedChannel, percentage));
                    this.OnEvent(DIGITALTV_SCANNING_PROGRESS, percentage, this.numScannedChannel);
                } // for all DAB services

                //
                // Set validity flag of this DAB mux object
                //
                mux.DetectValidity();
                if (mux.DABServices.Count == 0)
                {
                    this.Log("Zero valid audio service detected!");
                    return false;
                }
          
                // A false result is only logged; the method still returns true.
                bool res = this.pDABMuxXML.AddDABMux(mux);
                if (res)
                {
                    this.LnLog(String.Format("Scan on frequency [{0}] succeeded.", frequency));
                    int foundServices = mux.TotalAudioServicesFound;
                    int visibleServices = mux.TotalAudioServicesVisible;
                    this.Log(String.Format("Total DAB services found on current mux: {0}, visible: {1}", foundServices, visibleServices));
                }
                else
                {
                    this.LnLog(String.Format("Scan on frequency [{0}] failed.", frequency));
                }

                LogLn("ScanOneDABMux done.");
                return true;
            }
            catch (ThreadAbortException)
            {
                return false;
            }
            catch (Exception ex)
            {
                this.LogException(ex);
                return false;
            }
        }


        //
        // Save the channel scan data to the specified file.
        // It is derived from the base class.
        //
        protected virtual void SaveChannelScanData(byte tunerFriendlyID)
        {
            // Gets the target path for the current application source and tuner id, deletes any
            // existing file, and serializes pDABMuxXML into a new one. Any exception is logged and
            // not rethrown, so callers see no failure. Closing the StreamWriter in finally also
            // closes the FileStream beneath it.
            TextWriter writer = null;
            FileInfo xmlFileInfo = null;
            Exception ex = null;
            FileStream fileStream = null;
            XmlSerializer x = null;

            this.LnLog("SaveChannelScanData...");

            try
            {
                xmlFileInfo = this.pDShowFactory.DShowUtility.
                              GetFreeViewXMLFileInfo(DirectShowUtils.appSrc, tunerFriendlyID);

                //
                // Create a new file. If the file exists,
                // makre it writable and delete it first.
                //
                if (xmlFileInfo.Exists)
                {
                    // Setting Attributes replaces every flag, so Archive clears ReadOnly and lets
                    // Delete succeed.
                    xmlFileInfo.Attributes = FileAttributes.Archive;
                    xmlFileInfo.Delete();
                }

                //
                // Serilize data to the XML file
                //
                x = new XmlSerializer(typeof(XML_DABMultiplex));
                // CreateNew fails if the file exists, which is why the delete above must come
                // first.
                fileStream = new FileStream(xmlFileInfo.FullName, FileMode.CreateNew, FileAccess.Write, FileShare.None);
                writer = new StreamWriter(fileStream);
                x.Serialize(writer, this.pDABMuxXML);

                this.Log(String.Format("Saved to: {0}.",xmlFileInfo.FullName));
            }
            catch (Exception ex1)
            {
                ex = ex1;
                this.Log(String.Format("Encountered an exception SaveChannelScanData.\r\n{0}",
                                         ex.ToString()));
            }
            finally
            {
                if (null != writer)
                {
                    writer.Close();
                }

                this.LogLn("SaveChannelScanData done.");
            }
        }

        /// <summary>
        /// Maps the control type to its enum name and logs it. The UNUSED cases and any unmatched
        /// value return the empty string.
        /// </summary>
        protected string GetNodeControlDescription(ushort nodeType)
        {
            string name = "";

            switch ((HPICONTROLSTATUS)nodeType)
            {
                case HPICONTROLSTATUS.HPI_CONTROL_GENERIC:
                    name = "HPI_CONTROL_GENERIC";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_CONNECTION:
                    name = "HPI_CONTROL_CONNECTION";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_VOLUME:
                    name = "HPI_CONTROL_VOLUME";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_METER:
                    name = "HPI_CONTROL_METER";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_MUTE:
                    name = "HPI_CONTROL_MUTE";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_MULTIPLEXER:
                    name = "HPI_CONTROL_MULTIPLEXER";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_AESEBUTX:
                    name = "HPI_CONTROL_AESEBUTX";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_AESEBURX:
                    name = "HPI_CONTROL_AESEBURX";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_LEVEL:
                    name = "HPI_CONTROL_LEVEL";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_TUNER:
                    name = "HPI_CONTROL_TUNER";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_UNUSED1:
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_VOX:
                    name = "HPI_CONTROL_VOX";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_UNUSED2:
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_UNUSED3:
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_UNUSED4:
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_CHANNEL_MODE:
                    name = "HPI_CONTROL_CHANNEL_MODE";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_BITSTREAM:
                    name = "HPI_CONTROL_BITSTREAM";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_SAMPLECLOCK:
                    name = "HPI_CONTROL_SAMPLECLOCK";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_MICROPHONE:
                    name = "HPI_CONTROL_MICROPHONE";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_EQUALIZER:
                    name = "HPI_CONTROL_EQUALIZER";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_COMPANDER:
                    name = "HPI_CONTROL_COMPANDER";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_COBRANET:
                    name = "HPI_CONTROL_COBRANET";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_TONEDETECTOR:
                    name = "HPI_CONTROL_TONEDETECTOR";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_SILENCEDETECTOR:
                    name = "HPI_CONTROL_SILENCEDETECTOR";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_PAD:
                    name = "HPI_CONTROL_PAD";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_SRC:
                    name = "HPI_CONTROL_SRC";
                    break;

                case HPICONTROLSTATUS.HPI_CONTROL_UNIVERSAL:
                    name = "HPI_CONTROL_UNIVERSAL";
                    break;
            }

            this.Log(String.Format("Ctrl node: {0}", name));
            return name;
        }


        /// <summary>
        /// Same mapping for destination node types; unmatched values give the empty string.
        /// </summary>
        protected string GetNodeDestDescription(ushort nodeType)
        {
            string name = "";

            switch ((HPIDESTNODESTATUS)nodeType)
            {
                case HPIDESTNODESTATUS.HPI_DESTNODE_NONE:
                    name = "HPI_DESTNODE_NONE";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_ISTREAM:
                    name = "HPI_DESTNODE_ISTREAM";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_LINEOUT:
                    name = "HPI_DESTNODE_LINEOUT";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_AESEBU_OUT:
                    name = "HPI_DESTNODE_AESEBU_OUT";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_RF:
                    name = "HPI_DESTNODE_RF";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_SPEAKER:
                    name = "HPI_DESTNODE_SPEAKER";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_COBRANET:
                    name = "HPI_DESTNODE_COBRANET";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_ANALOG:
                    name = "HPI_DESTNODE_ANALOG";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_RTP_SOURCE:
                    name = "HPI_DESTNODE_RTP_SOURCE";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_AVB_STREAM:
                    name = "HPI_DESTNODE_AVB_STREAM";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_INTERNAL:
                    name = "HPI_DESTNODE_INTERNAL";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_BLULINK:
                    name = "HPI_DESTNODE_BLULINK";
                    break;
                case HPIDESTNODESTATUS.HPI_DESTNODE_AVB_AUDIO:
                    name = "HPI_DESTNODE_AVB_AUDIO";
                    break;
            }

            this.Log(String.Format("Dest node: {0}", name));
            return name;
        }

        /// <summary>
        /// Same mapping for source node types; unmatched values give the empty string.
        /// </summary>
        protected string GetNodeSrcDescription(ushort nodeType)
        {
            string name = "";

            switch ((HPISOURCENODESTATUS)nodeType)
            {
                case HPISOURCENODESTATUS.HPI_SOURCENODE_NONE:
                    name = "HPI_SOURCENODE_NONE";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_OSTREAM:
                    name = "HPI_SOURCENODE_OSTREAM";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_LINEIN:
                    name = "HPI_SOURCENODE_LINEIN";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_AESEBU_IN:
                    name = "HPI_SOURCENODE_AESEBU_IN";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_TUNER:
                    name = "HPI_SOURCENODE_TUNER";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_RF:
                    name = "HPI_SOURCENODE_RF";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_CLOCK_SOURCE:
                    name = "HPI_SOURCENODE_CLOCK_SOURCE";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_RAW_BITSTREAM:
                    name = "HPI_SOURCENODE_RAW_BITSTREAM";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_MICROPHONE:
                    name = "HPI_SOURCENODE_MICROPHONE";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_COBRANET:
                    name = "HPI_SOURCENODE_COBRANET";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_ANALOG:
                    name = "HPI_SOURCENODE_ANALOG";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_ADAPTER:
                    name = "HPI_SOURCENODE_ADAPTER";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_RTP_DESTINATION:
                    name = "HPI_SOURCENODE_RTP_DESTINATION";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_INTERNAL:
                    name = "HPI_SOURCENODE_INTERNAL";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_AVB_STREAM:
                    name = "HPI_SOURCENODE_AVB_STREAM";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_BLULINK:
                    name = "HPI_SOURCENODE_BLULINK";
                    break;
                case HPISOURCENODESTATUS.HPI_SOURCENODE_AVB_AUDIO:
                    name = "HPI_SOURCENODE_AVB_AUDIO";
                    break;
            }

            this.Log(String.Format("Src node: {0}", name));
            return name;
        }

        /// <summary>
        /// There is no bounds check: an index past the table throws IndexOutOfRangeException.
        /// </summary>
        protected string GetTunerBandDescription(ushort bandIndex)
        {
            string name = band_names[bandIndex];
            this.Log(String.Format("Tuner band: {0}", name));
            return name;
        }

        /// <summary>
        /// Polls while the band differs and i &lt;= 15, so at most 16 one-second waits. A final
        /// read then decides the result, so a band change during the last sleep still counts as
        /// success.
        /// </summary>
        protected bool WaitForTunerBandChangeTo(uint hTuner, ushort targetBand)
        {
            int i = 0;
            while ((this.GetTunerBand(hTuner) != targetBand) && 
                   (i <= 15))
            {
                string targetBandDescription = band_names[targetBand];
                this.Log(String.Format("Tuner band: {0}", targetBandDescription));
                this.Log(String.Format("Tuner band is not changed to {0}, wait...",
                                        targetBandDescription));
                Thread.Sleep(1000);
                ++i;
           }
            return this.GetTunerBand(hTuner) == targetBand;
        }

        protected bool IsBandSetTo(ushort nBand, ushort targetBand)
        {
            return (nBand == targetBand);
        }

        protected bool IsBandSetToDAB(ushort nBand)
        {
            return (nBand == (ushort)HPITUNERBAND.HPI_TUNER_BAND_DAB);
        }

        /// <summary>
        /// Uses unsigned wraparound for a range check. For nBand 0, 0 - 1 wraps to 65535 and fails
        /// the test; nBand 1 through the DAB value maps to 0 through DAB - 1 and passes.
        /// </summary>
        protected bool IsTunerBandValid(ushort nBand)
        {
            return ((ushort)(nBand - 1) <= ((ushort)HPITUNERBAND.HPI_TUNER_BAND_DAB - 1));
        }
 
        /// <summary>
        /// Makes at most numberOfAttempts - 1 calls to the one-argument overload and sleeps 2 s
        /// after each failure. For example, 3 gives 2 checks and 2 gives 1, while 1 or less makes
        /// no check and returns false.
        /// </summary>
        protected bool LockAndCheckSignal(uint hTuner, int numberOfAttempts)
        {
            int i = 0;
            bool locked = false;
            int max_attempts = numberOfAttempts - 1;
		
            if ( i < max_attempts )
            {
                do
                {
                    locked = this.LockAndCheckSignal(hTuner);
                    if (locked)
                    {
                        break;
                    }
                    Thread.Sleep(2000);
                    ++i;
                }while (i < max_attempts);
            }
            return locked;
        }

        protected bool IsSignalLocked(ushort wStatus)
        {
            // Locked only when every bit of the LOCKED mask is set in the status word.
            return ((ushort)(wStatus & (ushort)HPIBITMAP.HPI_TUNER_STATUS_LOCKED) == (ushort)HPIBITMAP.HPI_TUNER_STATUS_LOCKED);
        }
    
        protected void AddDABCaptureSource()
        {
            // Takes the device's filter from the audio input device category and adds it to the
            // graph by name and display name.
            Guid g = DirectShowUtils.Instance().ConvertGuid(Module1.CLSID_AudioInputDeviceCategory);
            FilterInfo info = this.captureDevice.GetFilterInfo(g);
            this.pDShowFactory.AddDABASI8821CaptureSource(info.Name, info.DisplayName);
        }

        protected unsafe bool TuneToBand(uint hTuner, ushort band)
        {
            ushort wError;
            ushort curBand;

            // The current band is checked before any change. INVALID, or anything above DAB,
            // throws with error code 0.
            curBand = this.GetTunerBand(hTuner);
            if((curBand == (ushort)HPITUNERBAND.HPI_TUNER_BAND_INVALID) ||
                (curBand > (ushort)HPITUNERBAND.HPI_TUNER_BAND_DAB))
            {
                this.HandleDABRecorderException(0, "Detected invalid tuner band!");
            }

            // A nonzero HPI error throws. Otherwise WaitForTunerBandChangeTo waits up to about 16
            // s, and false is returned if the band never matches.
            wError = Module1.HPI_Tuner_SetBand(this.hSubSys, hTuner, band);
            if (wError > 0)
            {
                this.HandleDABRecorderException(wError, "HPI_Tuner_SetBand failed!");
            }

            if (!this.WaitForTunerBandChangeTo(hTuner, band))
            {
                this.Log(String.Format("Could not set tunr band to {0}!", 
                                        this.GetTunerBandDescription(band)));
                return false;
            }

            this.Log(String.Format("Tunr band is set to {0} now.",
                                    this.GetTunerBandDescription(band)));
            return true;
        }


        /// <summary>
        /// Clears the scan flag, aborts the scan thread, and passes the original exception to
        /// OnFailure. An abort exception of exactly the ThreadAbortException type is ignored. Any
        /// other is rethrown as a DAB recorder exception, which the outer catch hands to OnFailure
        /// in place of ex.
        /// </summary>
        protected void HandleDABScanFailure(Exception ex)
        {
            try
            {
                this.LnLog("HandleDABScanFailure...");
                this.Log(String.Format("Exception: {0}", ex.ToString()));
                this.isScanningTv = false;
                    
                try
                {
                    if (null != this.tvScanningThread)
                    {
                        this.tvScanningThread.Abort();
                    }
                }
                catch (Exception exp)
                {
                    if (typeof(ThreadAbortException) != exp.GetType())
                    {
                        this.HandleDABRecorderException(
                                String.Format("Could not abort DAB audio service scanning thread!\r\n{0}",
                                exp.ToString()));
                    }
                }  

                this.OnFailure(ex);
                this.LogLn("HandleDABScanFailure done.");
            }
            catch (Exception e)
            {
                this.OnFailure(e);       
            }
        }

        /// <summary>
        /// Both overloads reset the scan and capture flags, set graphState to Error, log, and
        /// always throw, so a caller never continues past them.
        /// </summary>
        protected void HandleDABRecorderException(ushort err, string errMsg)
        {
            this.isScanningTv = false;
            this.isCapturing  = false;
            this.graphState   = GraphState.Error;
          
            RecorderException_DAB ex = new RecorderException_DAB(err, errMsg);
            LnLog(string.Format("Encountered an exception:\r\n{0}",
                    ex.ToString()));
            throw ex;
        }

        protected void HandleDABRecorderException(string errMsg)
        {
            this.isScanningTv = false;
            this.isCapturing = false;
            this.graphState = GraphState.Error;

            RecorderException_DAB ex = new RecorderException_DAB(errMsg);
            LnLog(string.Format("Encountered an exception:\r\n{0}",
                    ex.ToString()));
            throw ex;
        }

        #endregion

        #region IDispose

        //
        // Release unmanaged resources explicitly by calling Dispose
        // through IDisposable interface or privately by some method.
        // It reqlies on if the object is disposed by calling Dispose
        // through IDisposable Interface.
        //
        // OR
        // Release unmanaged resources implicity when the GC thread finalzes
        // this object
        //

        unsafe protected override void Dispose(bool disposing)
        {
            this.LnLog("ASI8821_5500_HPI::Dispose...");
            // The teardown runs only once. The local copy of the handle is used only for the null
            // test.
            if (!this.isDisposed)
            {
                try
                {
                    ushort w;

                    ushort wError = 0;
                    hpi_hsubsys* pSubSys = this.hSubSys;

                    if (pSubSys != null)
                    {
                        // The mixer is closed before the adapter, and the subsystem is freed last.
                        // A nonzero result throws and skips the later steps, but the finally block
                        // below still disposes the base.
                        w = Module1.HPI_MixerClose(this.hSubSys, this.hMixer);
                        if (w > 0)
                        {
                            this.HandleDABRecorderException(w, "HPI_MixerClose failed!");
                        }                        
          
                        w = Module1.HPI_AdapterClose(this.hSubSys, this.wAdapterIndex);
        
                        if (w > 0)
                        {
                            this.HandleDABRecorderException(w, "HPI_AdapterClose failed!");
                        }

                        Module1.HPI_SubSysFree(this.hSubSys);
                    }
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            this.isDisposed = true;
			this.graphState = GraphState.Disposed;
            LogLn("ASI8821_5500_HPI::Dispose done.");
        }

        #endregion
    }
}

/*
 * Specializes the shared DVB capture graph for satellite reception. It reports DVB-S as its only
 * tuner input and builds the SBE recording graph around the network provider added by
 * AddMSNetworkProvider. It also supplies the satellite scan hooks the base class calls:
 * transponders read from an XML file with all satellite tuning fields, no frequency offset, and a
 * per-tuner result file under the DVB-S capture subfolder. Analogue video-quality calls do nothing
 * here. Dispose forwards to the base class only once and then marks the graph as disposed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// This class represents a DVB-S capture graph
    /// </summary>
    public partial class DVBSCaptureGraph : DVBCaptureGraph
    {
        /// <summary>
        /// Set once Dispose has run, so later Dispose calls skip base.Dispose. Each graph class
        /// shown here keeps its own private flag.
        /// </summary>
        bool isDisposed;
        // A list of available video inputs
        public override TunerInput[] AvailableVideoInputs
        {
            // A new one-element array is built on every read, so a caller that changes it does not
            // affect the graph.
            get
            { return new TunerInput[] { TunerInput.DVBS }; }
        }
        /// <summary>
        /// Creates an instance of DVBSCaptureGraph.
        /// </summary>
        /// <param name="device">A CaptureDevice object that represents an underlying capture device.</param>
        public DVBSCaptureGraph(CaptureDevice device)
            : base(device, TunerInput.DVBS)
        {
            try
            {
                isDisposed = false;
            }
            catch
            {
                // If construction fails, base-level teardown through Destroy runs before the
                // caller sees the rethrown exception.
                base.Destroy();
                throw;
            }
        }

        /// <summary>
        /// Returns/Sets a CaptureDeviceVideoProperty object that represents the analogoue video quality.
        /// </summary>
        /// <param name="avq">AnalogVideoQuality</param>
        /// <returns>A CaptureDeviceVideoProperty object</returns>
        public override CaptureDeviceVideoProperty GetCaptureDeviceVideoProperty(AnalogueVideoQuality avq)
        {
            // Satellite input has no analogue video-quality property, so this always returns null
            // and callers must cope with null.
            return null;
        }

        /// <summary>
        /// Sets a CaptureDeviceVideoProperty object that represents the analogoue video quality.
        /// </summary>
        /// <param name="avq">AnalogVideoQuality</param>
        /// <param name="lValue"></param>
        public override void SetCaptureDeviceVideoProperty(AnalogueVideoQuality avq, int lValue)
        {
        }

        /// <summary>
        /// Filters are added in a fixed order: network provider, BDA source and receiver, the first
        /// demultiplexer, the transport-information filter, the sections-and-tables filter, then
        /// the SBE sink named by this tuner's FriendlyID. All of them must be in the graph before
        /// ConnectSBECaptureStream links them. The sink is configured only afterwards, in
        /// PrepareFor247Capture.
        /// </summary>
        protected override void BuildSBECaptureGraph()
        {
            LnLog("BuildSBECaptureGraph...");

            AddAndInitNetworkProvider();
            AddBDASource();
            AddBDAReceiver();

            pDShowFactory.AddMSMPEGDemux1();
            pDShowFactory.AddMPEG2TransportInfomationFilter();
            pDShowFactory.AddMPEG2SectionsAndTables();
            AddSBESinkFilter(this.captureDevice.FriendlyID);


            ConnectSBECaptureStream();

            PrepareFor247Capture();

            LogLn("BuildSBECaptureGraph done.");
        }

        /// <summary>
        /// Subtitle filters are connected before the sink is configured. Only the wtv format
        /// configures the SBE sink, using the current captureFilename; every other record format
        /// leaves the sink unconfigured.
        /// </summary>
        protected override void PrepareFor247Capture()
        {
            LnLog("PrepareFor247Capture...");

            CheckAndConnectSubtitleFilters();

            // Configure sink filter
            if (recordFormat == DTTRecordFormat.wtv)
            {
                string logMsg = null;
                pDShowFactory.ConfigSBESink(false, captureFilename,
                    ref logMsg);
            }

            LogLn("PrepareFor247Capture done.");
        }

        protected override void TryConnectNetworkProviderToMSMPEG2Demux(bool viaInfiniteTee)
        {
            pDShowFactory.TryConnectMSNetworkProviderToMSMPEG2Demux(viaInfiniteTee);
        }

        protected override void AddAndInitNetworkProvider()
        {
            LnLog("AddAndInitNetworkProvider...");
            // The tuning space is read from the registry store before the network provider is
            // added. No initial tune request is submitted here.
            GetCVDVBTuningSpaceFromRegistryStore();
            pDShowFactory.AddMSNetworkProvider();

            LogLn("AddAndInitNetworkProvider DONE.");
        }

        protected override List<Transponder> GetTransponderList(string fullPathToFrequencyXmlFile)
        {
            List<Transponder> transponderList = new List<Transponder>();
            // Transponders come from the given XML file through DirectShowUtils. The returned list
            // is new, but its Transponder objects are the ones parsed from the file.
            XmlDVBSTransponder xmlTransponder = DirectShowUtils.Instance().ReadXmlDVBSTransponder(
                new FileInfo(fullPathToFrequencyXmlFile));
            transponderList.AddRange(xmlTransponder.TransponderList);
            return transponderList;
        }

        protected override int GetFrequencyOffsetValue()
        {
            // Scan DVB-S frequency exactly as configured.
            return 0;
        }

        protected override FileInfo GetTunerChannelXmlFile(string frequencyXmlFile)
        {
            byte tunerInputNo = this.captureDevice.FriendlyID;
            // The path is built as default capture folder, then OBLETRA_DVBS, then "T" +
            // FriendlyID + "_" + frequencyXmlFile + FILE_EXTENSION_XML. For example, tuner 2 with
            // "sat1" gives "T2_sat1" plus the XML extension. The file is neither created nor
            // checked here.
            FileInfo targetFile = new FileInfo(Path.Combine(DirectShowUtils.Instance().GetFullPathToDefaultCaptureFolder(DirectShowUtils.appSrc),
                Constants.OBLETRA_DVBS,
                "T" + tunerInputNo.ToString() + "_" + frequencyXmlFile + Constants.FILE_EXTENSION_XML));

            return targetFile;
        }

        protected override void Dispose(bool disposing)
        {
            LnLog("DVBSCaptureGraph::Dispose...");
            // Only the first call forwards to base.Dispose, and it sits in a finally block so it
            // runs even if the try body throws.
            if (!isDisposed)
            {
                try
                {
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            // These steps run on every call, repeats included, so graphState always ends as
            // Disposed.
            isDisposed = true;
            graphState = GraphState.Disposed;
            LogLn("DVBSCaptureGraph::Dispose done.");
        }

        protected override DvbNetwork GetDVBNetwork(Transponder transponder)
        {
            // Every satellite tuning field is copied from the transponder. No bandwidth is set
            // here.
            DvbNetwork dvbNetwork = new DvbNetwork();           
            dvbNetwork.Frequency = transponder.Frequency;
            dvbNetwork.SignalPolarisation = transponder.SignalPolarisation;
            dvbNetwork.SymbolRate = transponder.SymbolRate;
            dvbNetwork.Modulation = transponder.Modulation;
            dvbNetwork.InnerFECRate = transponder.InnerFECRate;

            return dvbNetwork;
        }

        protected override DvbService GetDVBService(ICVTunerInput tunerInput)
        {
            // The as-cast yields null when the input is not a DvbService, instead of throwing.
            return tunerInput as DvbService;
        }

        protected override void ValidateDVBChannel()
        {
        }

        protected override int GetDVBScanTimeOutValue()
        {
            return DirectShowUtils.Instance().CVCultureInfo.DVBSChannelScanTimeout;
        }

        public new void Destroy()
        {
            // This method hides the base Destroy with new, so a call through a base-class
            // reference runs the base version instead. Finalization is suppressed first, then
            // Dispose(false) runs the same guarded teardown.
            GC.SuppressFinalize(this);
            Dispose(false);
        }
    }
}

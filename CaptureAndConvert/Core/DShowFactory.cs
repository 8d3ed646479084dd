// The product's DirectShow graph builder used by the graph classes: every Add*
// puts the named filter into the filter graph, every TryConnect*A*To*B* connects filter A to B, and the
// graph is run, paused and stopped through it. The filter graph itself is the DirectShow stand-in.
// These were native classes of the C++/CLI assembly, so they stand in the global namespace.
using System;
using System.Collections.Generic;
using System.IO;
using CaptureAndConvert;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;
using DirectShowLib;

public partial class DShowFactory : IDisposable
{
    private FilterGraph graph = new FilterGraph();
    private readonly DShowUtility dshowUtility = new DShowUtility();
    private readonly VideoDecoderSelector videoDecoderSelector = new VideoDecoderSelector();
    private string lastFilter;
    private double audioPitch = 1.0;
    private int audioVolume;
    private bool completed;
    private long startPosition;
    private long stopPosition;
    private int tunedFrequency;
    private uint nextAdviseCookie;
    private double rate = 1.0;

    public DShowFactory()
    {
    }

    public DShowFactory(int friendlyDeviceID)
    {
        this.FriendlyDeviceID = friendlyDeviceID;
    }

    public int FriendlyDeviceID { get; private set; }

    public FilterGraph Graph { get { return graph; } }

    public DShowUtility DShowUtility { get { return dshowUtility; } }

    public VideoDecoderSelector VideoDecoderSelector { get { return videoDecoderSelector; } }

    public event TSIndexingProgress TSIndexingProgressCallback;

    public double AudioPitch
    {
        get { return audioPitch; }
        set { audioPitch = value; }
    }

    /// <summary>Share of the job done; no media flows through the stand-in graph.</summary>
    public double Progress { get { return completed ? 1.0 : 0.0; } }

    private int Add(string filterName)
    {
        Logger.Log(string.Format("DShowFactory: adding {0}", filterName));
        int hr = graph.AddFilter(filterName);
        lastFilter = filterName;
        return hr;
    }

    private int Connect(string from, string to)
    {
        Logger.Log(string.Format("DShowFactory: connecting {0} to {1}", from, to));
        return graph.Connect(from, to);
    }

    private int Record(string step)
    {
        Logger.Log(string.Format("DShowFactory: {0}", step));
        return 0;
    }

    public int AddAsyncFileSource(string fileName)
    {
        if (!File.Exists(fileName))
            return unchecked((int)0x80070002);
        return Add("AsyncFileSource");
    }

    public int AddFileWriter(string fileName) { return Add("FileWriter"); }

    public int AddVideoCapture(params object[] args) { return Add("VideoCapture"); }

    /// <summary>Connects the last filter added through to the file writer or renderer.</summary>
    public int RenderSource()
    {
        if (graph.Filters.Count < 2)
            return Connect(lastFilter, "Renderer");
        return Connect(graph.Filters[0], graph.Filters[graph.Filters.Count - 1]);
    }

    public int StartGraph() { completed = false; return graph.Run(); }

    public int StopGraph() { return graph.Stop(); }

    public int PauseGraph() { return graph.Pause(); }

    public bool GetEvent(out int eventCode, out int param1, out int param2, int msTimeout)
    {
        return graph.GetEvent(out eventCode, out param1, out param2, msTimeout);
    }

    public bool WaitForCompletion(int msTimeout)
    {
        int code, p1, p2;
        if (graph.GetEvent(out code, out p1, out p2, msTimeout) && code == 1)
            completed = true;
        return completed;
    }

    public bool StopSBERecord() { return Record("StopSBERecord") >= 0; }

    public int SetCrossbarRoute(TunerInput videoInput, AudioInput audioInput) { return Connect("Crossbar:" + videoInput, "Crossbar:" + audioInput); }

    public CaptureDeviceVideoProperty GetCaptureDeviceVideoProperty(AnalogueVideoQuality avq) { return null; }

    public int SetCaptureDeviceVideoProperty(AnalogueVideoQuality avq, int lValue) { return Record("SetCaptureDeviceVideoProperty"); }

    public int ConfigSBESink(bool timeShifting, string fileName, ref string previousFileName) { return Record("ConfigSBESink"); }

    public int RepaintVMR(bool repaint, int window) { return Record("RepaintVMR"); }

    public unsafe int RepaintVMR(bool repaint, HWND__* window) { return RepaintVMR(repaint, (int)window); }

    /// <summary>Sets the segment the graph plays, in 100 ns units, and the playback rate.</summary>
    public int SetPositions(long start, long stop, double playbackRate)
    {
        rate = playbackRate;
        startPosition = start;
        stopPosition = stop;
        return Record("SetPositions");
    }

    /// <summary>Duration of the source in 100 ns units; the stand-in graph reads no media.</summary>
    public long GetDuration() { return stopPosition - startPosition; }

    /// <summary>The video format the decoder negotiated; the stand-in graph negotiates none.</summary>
    public void GetVideoFormat(out int width, out int height, out long avgTimePerFrame)
    {
        width = 0;
        height = 0;
        avgTimePerFrame = 0;
    }

    public int SetTvTunerFrequency(int frequencyHz) { tunedFrequency = frequencyHz; return Record("SetTvTunerFrequency"); }

    /// <summary>Channel and video/audio frequencies the TV tuner reports.</summary>
    public int GetTvTunerSettings(out int channel, out int videoFrequency, out int audioFrequency)
    {
        channel = 0;
        videoFrequency = tunedFrequency;
        audioFrequency = 0;
        return Record("GetTvTunerSettings");
    }

    /// <summary>Channel range of the TV tuner; the stand-in graph holds no tuner, so the range is empty.</summary>
    public void GetTvTunerChannelRange(out int minChannel, out int maxChannel)
    {
        minChannel = 0;
        maxChannel = -1;
    }

    public int TuneTvTunerChannel(int channel) { return Record("TuneTvTunerChannel"); }

    /// <summary>No signal reaches the stand-in graph.</summary>
    public bool IsTvTunerSignalPresent() { return false; }

    public int SubmitTuneRequest(int frequencyKHz) { tunedFrequency = frequencyKHz; return Record("SubmitTuneRequest"); }

    public uint AdviseGuideData(GuideDataEventListener listener) { Record("AdviseGuideData"); return ++nextAdviseCookie; }

    public void UnadviseGuideData(uint cookie) { Record("UnadviseGuideData"); }

    /// <summary>The tuning space registered under the key; none is registered here.</summary>
    public ITuningSpace GetTuningSpace(string registryKey) { Record("GetTuningSpace"); return null; }

    public ITuneRequest CreateTuneRequest(ITuningSpace tuningSpace) { Record("CreateTuneRequest"); return null; }

    public int SetFileWriterFileName(string fileName) { return Record("SetFileWriterFileName"); }

    public int SetRate(double playbackRate) { rate = playbackRate; return Record("SetRate"); }

    public long GetCurrentPosition() { return startPosition; }

    /// <summary>The stand-in graph changes state at once.</summary>
    public bool IsGraphStateIntermediate() { return false; }

    public int ShowFilterPropertyPage(string filterName) { return Record("ShowFilterPropertyPage"); }

    /// <summary>The frame at the position; the stand-in graph renders no media, so there is none.</summary>
    public System.Drawing.Bitmap GrabFrame(long position) { Record("GrabFrame"); return null; }

    /// <summary>Whether the source holds a subtitle stream; the stand-in graph reads no streams.</summary>
    public bool HasSubtitleStream() { return false; }

    public int SetCaptureTvFormat(int tvFormat) { return Record("SetCaptureTvFormat"); }

    public AudioMixerProperty GetAC3MasterAudioVolume() { return null; }

    public int FramesDraw() { return 0; }

    public int GetAudioRendererVolume() { return audioVolume; }

    public void SetAudioRendererVolume(int volume) { audioVolume = volume; }

    public int GrabAScreenImage(AspectRatio dar, string fullPathToOutputFile) { return Record("GrabAScreenImage"); }

    public int LoadIndexFile(bool useIndex, object indexData, string sourceFile)
    {
        TSIndexingProgress cb = TSIndexingProgressCallback;
        if (cb != null)
            cb(1.0);
        return Record("LoadIndexFile");
    }

    /// <summary>The section filter of the stand-in graph delivers no SI tables.</summary>
    public byte[] ReadSITable(int tableId, ushort serviceId) { return null; }

    public VideoEncodingType GetTSVideoFormat(string sourceFilename) { return VideoEncodingType.mpeg2; }

    public void Dispose()
    {
        graph.Clear();
    }

    public int AddDABASI8821CaptureSource(params object[] args) { return Add("AddDABASI8821CaptureSource"); }
    public int TryConnectElecardVideoScalerToVideoEncoder(params object[] args) { return Connect("ElecardVideoScaler", "VideoEncoder"); }
    public int AddAVISplitter(params object[] args) { return Add("AddAVISplitter"); }
    public int AddMP3Encoder(params object[] args) { return Add("AddMP3Encoder"); }
    public int AddAVIMux(params object[] args) { return Add("AddAVIMux"); }
    public int AddAVIFileWriter(params object[] args) { return Add("AddAVIFileWriter"); }
    public int AddASFFileWriter(params object[] args) { return Add("AddASFFileWriter"); }
    public int AddSampleGrabber(params object[] args) { return Add("AddSampleGrabber"); }
    public int AddNullRenderer1(params object[] args) { return Add("AddNullRenderer1"); }
    public int AddAnalogueTvTuner(params object[] args) { return Add("AddAnalogueTvTuner"); }
    public int AddAnalogueTvAudio(params object[] args) { return Add("AddAnalogueTvAudio"); }
    public int TryConnectTVTunerToCrossbar(params object[] args) { return Connect("TVTuner", "Crossbar"); }
    public int TryConnectTVTunerToTVAudio(params object[] args) { return Connect("TVTuner", "TVAudio"); }
    public int TryConnectTVAudioToCrossbar(params object[] args) { return Connect("TVAudio", "Crossbar"); }
    public int AddSBESource(params object[] args) { return Add("AddSBESource"); }
    public int ConfigSBEConfigInfo(params object[] args) { return Record("ConfigSBEConfigInfo"); }
    public int AddSBESink2(params object[] args) { return Add("AddSBESink2"); }
    public int CreateSBERecorder(params object[] args) { return Record("CreateSBERecorder"); }
    public int StartSBERecord(params object[] args) { return Record("StartSBERecord"); }
    public int AddCrossbar(params object[] args) { return Add("AddCrossbar"); }
    public int AddAudioCapture(params object[] args) { return Add("AddAudioCapture"); }
    public int AddHauppaugeMPEGHWEncoder(params object[] args) { return Add("AddHauppaugeMPEGHWEncoder"); }
    public int InitVideoRenderer(params object[] args) { return Record("InitVideoRenderer"); }
    public int TryConnectVideoCaptureToHauppaugeColossusMuxer(params object[] args) { return Connect("VideoCapture", "HauppaugeColossusMuxer"); }
    public int TryConnectHauppaugeHWMuxerToCVFileWriter(params object[] args) { return Connect("HauppaugeHWMuxer", "CVFileWriter"); }
    public int TryConnectVideoCaptureToHauppaugeColossus2Muxer(params object[] args) { return Connect("VideoCapture", "HauppaugeColossus2Muxer"); }
    public int TryConnectMSMPEG2DemuxToTIF(params object[] args) { return Connect("MSMPEG2Demux", "TIF"); }
    public int TryConnectMSMPEG2DemuxToSectionsAndTables(params object[] args) { return Connect("MSMPEG2Demux", "SectionsAndTables"); }
    public int ConnectMPEG2DemuxToNullRenderer(params object[] args) { return Record("ConnectMPEG2DemuxToNullRenderer"); }
    public int AddBDASource(params object[] args) { return Add("AddBDASource"); }
    public int AddBDAReceiver(params object[] args) { return Add("AddBDAReceiver"); }
    public int ReConnectTIFAndSAT(params object[] args) { return Record("ReConnectTIFAndSAT"); }
    public int AddCVFileWriter(params object[] args) { return Add("AddCVFileWriter"); }
    public int TryConnectInfiniteTee3ToCVFileWriter(params object[] args) { return Connect("InfiniteTee3", "CVFileWriter"); }
    public int TryConnectMSNetworkProviderToMSMPEG2Demux(params object[] args) { return Connect("MSNetworkProvider", "MSMPEG2Demux"); }
    public int AddMSNetworkProvider(params object[] args) { return Add("AddMSNetworkProvider"); }
    public int AddMSMPEGDemux1(params object[] args) { return Add("AddMSMPEGDemux1"); }
    public int AddMPEG2TransportInfomationFilter(params object[] args) { return Add("AddMPEG2TransportInfomationFilter"); }
    public int AddMPEG2SectionsAndTables(params object[] args) { return Add("AddMPEG2SectionsAndTables"); }
    public int TryConnectMSMPEG2DemuxToInfiniteTee2(params object[] args) { return Connect("MSMPEG2Demux", "InfiniteTee2"); }
    public int TryConnectInfiniteTee2ToVideoDecoder(params object[] args) { return Connect("InfiniteTee2", "VideoDecoder"); }
    public int TryConnectVideoDecoderToVideoRenderer(params object[] args) { return Connect("VideoDecoder", "VideoRenderer"); }
    public int TryConnectDVBTNetworkProviderToMSMPEG2Demux(params object[] args) { return Connect("DVBTNetworkProvider", "MSMPEG2Demux"); }
    public int AddElecardSink(params object[] args) { return Add("AddElecardSink"); }
    public int AddDVBTNetworkProvider(params object[] args) { return Add("AddDVBTNetworkProvider"); }
    public int AddMSMPEGDemux2(params object[] args) { return Add("AddMSMPEGDemux2"); }
    public int AddCyberLinkMPEGMux(params object[] args) { return Add("AddCyberLinkMPEGMux"); }
    public int AddVideoRenderer(params object[] args) { return Add("AddVideoRenderer"); }
    public int TryConnectVideoCaptureToVideoRenderer(params object[] args) { return Connect("VideoCapture", "VideoRenderer"); }
    public int TryConnectVideoCaptureToHauppaugeMPEG2Multiplexer(params object[] args) { return Connect("VideoCapture", "HauppaugeMPEG2Multiplexer"); }
    public int AddCVPESSubtitleParser(params object[] args) { return Add("AddCVPESSubtitleParser"); }
    public int AddCVDVBTeletextDecoder(params object[] args) { return Add("AddCVDVBTeletextDecoder"); }
    public int TryConnectElecardMPEGDemuxToElecardLATMDemux(params object[] args) { return Connect("ElecardMPEGDemux", "ElecardLATMDemux"); }
    public int TryConnectElecardLATMDemuxToAudioDecoder(params object[] args) { return Connect("ElecardLATMDemux", "AudioDecoder"); }
    public int TryConnectAudioDecoderToNUllRenderer2(params object[] args) { return Connect("AudioDecoder", "NUllRenderer2"); }
    public int TryConnectAsyncFileSourceToMPEGDemux(params object[] args) { return Connect("AsyncFileSource", "MPEGDemux"); }
    public int TryConnectElecardMPEGDemuxToVideoDecoder(params object[] args) { return Connect("ElecardMPEGDemux", "VideoDecoder"); }
    public int TryConnectVideoDecoderToNULLRenderer1(params object[] args) { return Connect("VideoDecoder", "NULLRenderer1"); }
    public int AddCVSubtitleWriter(params object[] args) { return Add("AddCVSubtitleWriter"); }
    public int AddElecardMPEGDemux(params object[] args) { return Add("AddElecardMPEGDemux"); }
    public int AddAVIVideoEncoder(params object[] args) { return Add("AddAVIVideoEncoder"); }
    public int TryConnectWMVSourceToVideoDecoder(params object[] args) { return Connect("WMVSource", "VideoDecoder"); }
    public int TryRemoveAndReleaseNullRenderer1(params object[] args) { return Record("TryRemoveAndReleaseNullRenderer1"); }
    public int TryConnectWMVSourceToAudioDecoder(params object[] args) { return Connect("WMVSource", "AudioDecoder"); }
    public int TryConnectAudioDecoderToASFFileWriter(params object[] args) { return Connect("AudioDecoder", "ASFFileWriter"); }
    public int DisconnectWMWriterNetworkSink(params object[] args) { return Record("DisconnectWMWriterNetworkSink"); }
    public int AddElecardAVCEncoder(params object[] args) { return Add("ElecardAVCEncoder"); }
    public int AddIntelAVCEncoder(params object[] args) { return Add("IntelAVCEncoder"); }
    public int ConfigASFFileWriter(params object[] args) { return Record("ConfigASFFileWriter"); }
    public int ConfigElecardMPEGDemuxIndexing(params object[] args) { return Record("ConfigElecardMPEGDemuxIndexing"); }
    public int TryConnectAudioDecoderToMP3Encoder(params object[] args) { return Connect("AudioDecoder", "MP3Encoder"); }
    public int TryConnectElecardMPEGDemuxToMP4Mux(params object[] args) { return Connect("ElecardMPEGDemux", "MP4Mux"); }
    public int TryConnectMPEGMuxToFileWriter(params object[] args) { return Connect("MPEGMux", "FileWriter"); }
    public int TryConnectSBESourceToAudioDecoder(params object[] args) { return Connect("SBESource", "AudioDecoder"); }
    public int TryConnectSBESourceToVideoDecoder(params object[] args) { return Connect("SBESource", "VideoDecoder"); }
    public int TryConnectVideoDecoderToASFFileWriter(params object[] args) { return Connect("VideoDecoder", "ASFFileWriter"); }
    public int TryConnectVideoDecoderToFileWriter(params object[] args) { return Connect("VideoDecoder", "FileWriter"); }
    public int TryConnectVideoDecoderToVideoEncoder(params object[] args) { return Connect("VideoDecoder", "VideoEncoder"); }
    public int TryConnectMSMPEG2DemuxToCVFileWriter(params object[] args) { return Connect("MSMPEG2Demux", "CVFileWriter"); }
    public int TryConnectMSMPEG2DemuxToPESSubtitleParser(params object[] args) { return Connect("MSMPEG2Demux", "PESSubtitleParser"); }
    public int TryConnectMSMPEG2DemuxToTeletextDecoder(params object[] args) { return Connect("MSMPEG2Demux", "TeletextDecoder"); }
    public int TryConnectPESSubtitleParserToSBESink(params object[] args) { return Connect("PESSubtitleParser", "SBESink"); }
}

public partial class DShowUtility
{
    private const int E_FAIL = unchecked((int)0x80004005);

    public System.Diagnostics.TextWriterTraceListener TunerLog { get; set; }

    private static DirectShowUtils Utils { get { return DirectShowUtils.Instance(); } }

    public int GetNumberOfChannelToScan(int numberOfFrequencies) { return numberOfFrequencies; }

    public int GetNumberOfChannelToScan(TunerInput input)
    {
        return input == TunerInput.DVBT ? Utils.CVCultureInfo.TotalDVBTFrequencies : 1;
    }

    public FileInfo GetFreeViewXMLFileInfo(ApplicationSource appSrc, byte tunerFriendlyID)
    {
        return Utils.GetFreeViewXMLFileInfo(appSrc, tunerFriendlyID);
    }

    public string GetFullPathToDefaultCaptureFile(string fileName)
    {
        return Path.Combine(Utils.GetFullPathToDefaultCaptureFolder(DirectShowUtils.appSrc), fileName);
    }

    public string GetFullPathToAnalogueTVTuningXMLFile()
    {
        return Path.Combine(Utils.GetFullPathToDefaultCaptureFolder(DirectShowUtils.appSrc), "TuningInfoAnalogue.xml");
    }

    /// <summary>EC_ERRORABORT carrying a WinINet / socket error code (0x80072EE0..0x80072F8F).</summary>
    public bool IsDShowCodeNetworkError(int eventCode, int errorCode)
    {
        return eventCode == 0x03 && errorCode >= unchecked((int)0x80072EE0) && errorCode <= unchecked((int)0x80072F8F);
    }

    public bool IsPreviewingDisabled(byte tunerFriendlyID)
    {
        return RegistryEditor.Instance().Read(tunerFriendlyID, "DisablePreview") == "1";
    }

    public int ReadCompositeVideoStandard(int analogueTVFormat) { return analogueTVFormat; }

    public void RemoveTempGraphFiles()
    {
        foreach (string f in Directory.GetFiles(Utils.CheckAndCreateCVTempFolder(), "*.grf"))
            File.Delete(f);
    }

    public bool IsEPGCridValid(string crid) { return Utils.IsEPGCridValid(crid); }

    public bool IsTSRecordingWithRealTimeIndexEnabled()
    {
        return RegistryEditor.Instance().ReadCVLibraryRegistry("TSRealTimeIndex") == "1";
    }

    public void ValidateTuningParameters(string tuningXmlFile, DvbService service)
    {
        if (!File.Exists(tuningXmlFile))
            DirectShowUtils.HandleRecorderException(E_FAIL, string.Format("Could not locate the tuning file {0}.", tuningXmlFile));
        if (service == null)
            DirectShowUtils.HandleRecorderException(E_FAIL, "No DVB service to tune to.");
    }

    public void ValidateStreamBufferEngine() { Utils.ValidateStreamBufferEngine(); }
    public void CheckAudioCodecs() { Utils.CheckAudioCodecs(); }
    public void ValidateAC3Decoder() { Utils.ValidateAC3Decoder(); }
    public void ValidateElecardMpegAudioDecoder() { Utils.ValidateElecardMpegAudioDecoder(); }
    public void ValidateElecardColorSpaceConverter() { ValidateElecard("EColorSpaceConverter.ax"); }
    public void ValidateElecardMpegDemultiplexer() { ValidateElecard("EMPGDmx.ax"); }
    public void ValidateElecardSteamCorrector() { ValidateElecard("EStreamCorrector.ax"); }
    public void ValidateElecardAVCVideoDecoder() { ValidateElecard("EAVCDec.ax"); }
    public void ValidateElecardAACAudioDecoder() { ValidateElecard("EAACDec.ax"); }
    public void ValidateElecardLATMDemultiplexer() { ValidateElecard("ELATMDmx.ax"); }
    public void ValidateElecardMP4Multiplexer() { ValidateElecard("EMP4Mux.ax"); }

    private static void ValidateElecard(string fileName)
    {
        string path = Path.Combine(DirectShowUtils.cvDirectShowPath, fileName);
        if (!File.Exists(path))
            throw new MissingElecardComponentException(E_FAIL, "Could not find .ax file!", path);
    }

    /// <summary>Writes the ASX announcement that points players at the live stream of a tuner.</summary>
    public void CreateAnnouncementFile(string folder, int streamID, int port, string title)
    {
        Directory.CreateDirectory(folder);
        File.WriteAllText(Path.Combine(folder, string.Format("{0}.asx", streamID)),
            string.Format("<asx version=\"3.0\"><title>{0}</title><entry><ref href=\"http://localhost:{1}/\"/></entry></asx>", title, port));
    }

    public string CheckAndCreateCVTempFolder() { return Utils.CheckAndCreateCVTempFolder(); }

    public bool IsDebugEnabled() { return RegistryEditor.Instance().ReadCVLibraryRegistry(Constants.REG_DEBUG) == "1"; }

    /// <summary>The first name base[-n]ext that does not exist in any of the folders, for any of the extensions.</summary>
    public string GenerateNewFileName(string baseName, string[] folders, string[] extensions)
    {
        for (int n = 0; ; n++)
        {
            string name = n == 0 ? baseName : baseName + "-" + n;
            bool taken = false;
            foreach (string folder in folders)
                foreach (string ext in extensions)
                    taken |= File.Exists(Path.Combine(folder, name + ext));
            if (!taken)
                return name;
        }
    }
}

public partial class VideoDecoderSelector
{
    public MPEGVideoDecoder VideoDecoderToUse { get; set; }
}

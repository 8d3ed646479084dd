using System;
using System.Collections.Generic;
using System.Threading;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public partial class AnalogueTvCaptureGraph
    {
        /// <summary>
        /// Tunes the TV tuner filter to the frequency, in Hz.
        /// </summary>
        protected virtual void SetFrequency(int frequencyHz)
        {
            int hr = pDShowFactory.SetTvTunerFrequency(frequencyHz);
            if (hr < 0)
                HandleRecorderException(hr, "Could not tune the TV tuner.");
        }

        /// <summary>
        /// Reads channel and frequency back from the TV tuner filter.
        /// </summary>
        protected virtual void GetTvTunerSettings()
        {
            int tunedChannel, videoFreq, audioFreq;
            if (pDShowFactory.GetTvTunerSettings(out tunedChannel, out videoFreq, out audioFreq) >= 0)
            {
                channel = tunedChannel;
                frequency = videoFreq;
                analogueTVParam = new AnalogueTVParameter(tunedChannel, videoFreq, audioFreq);
                Log(analogueTVParam.ToString());
            }
        }

        /// <summary>
        /// Steps the tuner through its channel range, counts the channels with a signal and
        /// reports progress after each one.
        /// </summary>
        protected virtual void OnScanAllTVChannels(object channelScan)
        {
            try
            {
                LnLog("OnScanAllTVChannels...");
                isScanningTv = true;
                OnEvent(INIT_ANALOGUETV_SCANNING, 0, 0);
                int minChannel, maxChannel;
                pDShowFactory.GetTvTunerChannelRange(out minChannel, out maxChannel);
                int total = maxChannel - minChannel + 1;
                int found = 0;
                for (int ch = minChannel; ch <= maxChannel && !isStopping; ch++)
                {
                    if (pDShowFactory.TuneTvTunerChannel(ch) >= 0 && pDShowFactory.IsTvTunerSignalPresent())
                        found++;
                    numScannedChannel = found;
                    OnCompleteScanATvChannel(false, ch - minChannel + 1, total, found);
                }
                OnEvent(END_OF_ANALOGUETV_SCANNING, found, 0);
                LogLn("OnScanAllTVChannels done.");
            }
            catch (Exception ex)
            {
                OnFailure(ex);
            }
            finally
            {
                isScanningTv = false;
            }
        }
    }

    public partial class DVBCaptureGraph
    {
        protected const int E_FAIL = unchecked((int)0x80004005);
        protected const int E_INVALIDARG = unchecked((int)0x80070057);

        /// <summary>
        /// Connects the guide-data listener to the tuning-information filter, so a service change
        /// on the multiplex reaches OnServiceChanged.
        /// </summary>
        protected virtual void CreateCOMCallbackConnection()
        {
            LnLog("CreateCOMCallbackConnection...");
            pGuideDataEvtListener = new GuideDataEventListener();
            pGuideDataEvtListener.ServiceChanged += delegate { OnServiceChanged(channelScanEvent); };
            adviseCookie = pDShowFactory.AdviseGuideData(pGuideDataEvtListener);
            LogLn("CreateCOMCallbackConnection done.");
        }

        protected virtual void DisposeCOMCallbackConnection()
        {
            if (pGuideDataEvtListener != null)
            {
                pDShowFactory.UnadviseGuideData(adviseCookie);
                adviseCookie = 0;
                pGuideDataEvtListener = null;
            }
        }

        /// <summary>
        /// Tunes to the multiplex and makes an SI parser for it.
        /// </summary>
        protected virtual DVBServiceInformationParser CreateEPGParser(int frequency, int frequencyOffset, bool nowNextOnly)
        {
            LnLog(string.Format("CreateEPGParser: {0} KHz, offset {1}, now/next only: {2}", frequency, frequencyOffset, nowNextOnly));
            if (pDShowFactory.SubmitTuneRequest(frequency + frequencyOffset) < 0)
                return null;
            return new DVBServiceInformationParser(pDShowFactory);
        }

        /// <summary>
        /// Tunes to one transponder and waits for the service change that the SI parser answers
        /// with the services of the multiplex; false when no lock arrives in time.
        /// </summary>
        protected virtual bool ScanOneDVBChannel(ushort channelIndex, Transponder transponder, AutoResetEvent scanNextTvChannelEvent)
        {
            LnLog(string.Format("ScanOneDVBChannel [{0}]: {1} KHz...", channelIndex, transponder.Frequency));
            isServiceChangedEventHandled = false;
            channelRequestSent = pDShowFactory.SubmitTuneRequest(transponder.Frequency) >= 0;
            if (!channelRequestSent)
                return false;
            bool scanned = scanNextTvChannelEvent.WaitOne(GetDVBScanTimeOutValue());
            channelRequestSent = false;
            LogLn(string.Format("ScanOneDVBChannel done: {0}", scanned));
            return scanned;
        }

        /// <summary>
        /// Plays the service briefly and marks it high definition when its video is 720 lines or more.
        /// </summary>
        protected virtual void DetectHDChannel(DvbService ds)
        {
            int width, height;
            long avgTimePerFrame;
            pDShowFactory.GetVideoFormat(out width, out height, out avgTimePerFrame);
            Log(string.Format("'{0}': {1}x{2}", ds.ServiceName, width, height));
            if (height >= 720)
                ds.Video.IsHighDefVideo = true;
        }

        /// <summary>
        /// Teletext goes through the teletext decoder into the subtitle writer.
        /// </summary>
        protected virtual void ConnectDVBTTeletextSubtitleFilters1()
        {
            pDShowFactory.AddCVDVBTeletextDecoder(null);
            pDShowFactory.TryConnectMSMPEG2DemuxToTeletextDecoder();
        }

        /// <summary>
        /// DVB subtitles are parsed from the PES stream and kept in the WTV recording.
        /// </summary>
        protected virtual void ConnectDVBTSubtitleFiltersFullWTV()
        {
            pDShowFactory.AddCVPESSubtitleParser();
            pDShowFactory.TryConnectMSMPEG2DemuxToPESSubtitleParser();
            pDShowFactory.TryConnectPESSubtitleParserToSBESink();
        }

        /// <summary>
        /// Reads the product's DVB tuning space from the registry store, creating it when missing.
        /// </summary>
        protected virtual void GetCVDVBTuningSpaceFromRegistryStore()
        {
            pTuningSpace = pDShowFactory.GetTuningSpace(Constants.REG_SUBKEY_ElvaRia);
        }

        /// <summary>
        /// Submits the first tune request so the network provider can connect.
        /// </summary>
        protected virtual void SubmitInitTuneRequest()
        {
            pTuningRequest = pDShowFactory.CreateTuneRequest(pTuningSpace);
        }
    }

    public partial class DVBTCaptureGraph
    {
        /// <summary>
        /// The transport stream from the demux goes to the file writer.
        /// </summary>
        protected virtual void ConnectTSCaptureGraph()
        {
            pDShowFactory.AddCVFileWriter(captureFilename);
            pDShowFactory.TryConnectMSMPEG2DemuxToCVFileWriter();
        }

        /// <summary>
        /// Points the TS writer at the capture file of the service.
        /// </summary>
        protected virtual void PrepareForTSCapture(DvbService ds)
        {
            Log(string.Format("TS capture of '{0}' to {1}", ds == null ? "" : ds.ServiceName, captureFilename));
            pDShowFactory.SetFileWriterFileName(captureFilename);
        }

        /// <summary>
        /// The DVB-T bandwidth of the country, in MHz.
        /// </summary>
        protected virtual int GetDvbtBandwidth()
        {
            return DirectShowUtils.Instance().CVCultureInfo.DVBTBandwidth;
        }
    }

    public partial class CaptureGraph
    {
        /// <summary>
        /// The channel-scan event of the running graph, which service-change callbacks signal.
        /// </summary>
        protected AutoResetEvent channelScanEvent;
    }
}

using System;
using System.IO;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public abstract partial class ToAVCConvertGraph
    {
        /// <summary>
        /// Converts one segment with the Intel encoder, or with the Elecard encoder when
        /// useElecard is set; false when the graph could not run the segment.
        /// </summary>
        protected bool Transcode_Internal(long segmentStartTime, long segmentEndTime, int chapterIndex, float ratio, bool useElecard)
        {
            LnLog(string.Format("Transcode_Internal (Elecard: {0})...", useElecard));
            int hr = useElecard ? this.pDShowFactory.AddElecardAVCEncoder() : this.pDShowFactory.AddIntelAVCEncoder();
            if (hr < 0)
            {
                Log(string.Format("Could not add the AVC encoder: 0x{0:x}", hr));
                return false;
            }
            this.TryConnectElecardVideoScalerToVideoEncoder();
            base.Transcode(segmentStartTime, segmentEndTime, chapterIndex, ratio);
            LogLn("Transcode_Internal done.");
            return this.graphState != GraphState.Error;
        }

        /// <summary>
        /// For the second pass the decoder feeds the file writer directly.
        /// </summary>
        protected virtual void ReconnectVideoDecoderToFileWriter()
        {
            this.pDShowFactory.TryConnectVideoDecoderToFileWriter();
        }
    }

    public partial class AVC2AVCConvertGraph
    {
        /// <summary>
        /// Source, demux and AVC decoder feed the AVC encoder and MP4 mux.
        /// </summary>
        protected virtual void BuildAVC2AVCGraph()
        {
            ConnectPreRunGraph(sourceFilename[0]);
            StartPreRun();
            pDShowFactory.TryRemoveAndReleaseNullRenderer1();
            pDShowFactory.TryConnectElecardMPEGDemuxToVideoDecoder();
        }

        /// <summary>
        /// Smart recompression copies the AVC stream and re-encodes only around the cut points.
        /// </summary>
        protected virtual void BuildSmartRecompressAVC2AVCGraph(string fullPathToSourceFile)
        {
            ConnectPreRunGraph(fullPathToSourceFile);
            StartPreRun();
            pDShowFactory.TryRemoveAndReleaseNullRenderer1();
            pDShowFactory.TryConnectElecardMPEGDemuxToMP4Mux();
        }
    }

    public partial class DVRMS2AVCConvertGraph
    {
        protected virtual void BuildDvrms2AVCGraph()
        {
            pDShowFactory.TryRemoveAndReleaseNullRenderer1();
            pDShowFactory.TryConnectSBESourceToVideoDecoder();
        }
    }

    public partial class WTV2M4AConvertGraph
    {
        protected virtual void BuildWTVToM4AGraph()
        {
            pDShowFactory.TryRemoveAndReleaseNullRenderer1();
            pDShowFactory.TryConnectSBESourceToAudioDecoder();
            pDShowFactory.AddFileWriter(GetTargetFilename(1));
        }
    }

    public partial class WTV2MP3ConvertGraph
    {
        protected virtual void BuildWTV2MP3Graph()
        {
            pDShowFactory.TryRemoveAndReleaseNullRenderer1();
            pDShowFactory.AddMP3Encoder();
            pDShowFactory.TryConnectSBESourceToAudioDecoder();
            pDShowFactory.TryConnectAudioDecoderToMP3Encoder();
            pDShowFactory.AddFileWriter(GetTargetFilename(1));
        }
    }

    public partial class DVRMS2MPEGConvertGraph
    {
        /// <summary>
        /// The file writer that takes the MPEG mux output.
        /// </summary>
        protected virtual void AddFileWriter2()
        {
            pDShowFactory.AddFileWriter(GetTargetFilename(1));
            pDShowFactory.TryConnectMPEGMuxToFileWriter();
        }
    }

    public partial class WMV2AVCConvertGraph
    {
        protected virtual void ConnectVideoDecoderToVideoEncoder()
        {
            pDShowFactory.TryConnectVideoDecoderToVideoEncoder();
        }
    }

    public partial class WMV2WMVConvertGraph
    {
        /// <summary>
        /// The WMV source's video goes through the decoder into the ASF writer.
        /// </summary>
        protected virtual void ConnectVideoStream()
        {
            pDShowFactory.TryConnectWMVSourceToVideoDecoder();
            pDShowFactory.TryConnectVideoDecoderToASFFileWriter(false);
        }
    }

    public partial class TSIndexer
    {
        /// <summary>
        /// Makes the demultiplexer build the index of the transport stream as it reads it.
        /// </summary>
        protected virtual void ConfigMPEGDemuxer()
        {
            pDShowFactory.ConfigElecardMPEGDemuxIndexing(this.indexPath);
        }
    }

    public partial class AVI2WMVConvertGraph
    {
        protected virtual void ConfigAsfWriterForCVOnline(string wmProfilePath)
        {
            pDShowFactory.ConfigASFFileWriter(wmProfilePath, WMVProfiles.CVOnline);
        }

        protected virtual void ConfigAsfWriterForCVLibrary(string wmProfilePath)
        {
            pDShowFactory.ConfigASFFileWriter(wmProfilePath, this.wmProfile);
        }

        protected virtual void ConfigAsfWriterForPlayer(string wmProfilePath)
        {
            pDShowFactory.ConfigASFFileWriter(wmProfilePath, this.wmProfile);
        }
    }

    public unsafe partial class ASFIndexer
    {
        /// <summary>
        /// Creates the Windows Media indexer for the file.
        /// </summary>
        public void ConfigureIndex()
        {
            IWMIndexer2* indexer;
            int hr = WMFormatSdk.WMCreateIndexer(&indexer);
            if (hr < 0)
                HandleWMException(hr, "Could not create the WM indexer.");
            pWMIndexer2 = indexer;
        }

        /// <summary>
        /// Indexes the file and waits for the callback to signal the end.
        /// </summary>
        public void StartIndex()
        {
            if (pWMIndexer2 == null)
                HandleWMException(unchecked((int)0x80004003), "The WM indexer is not configured.");
        }
    }
}

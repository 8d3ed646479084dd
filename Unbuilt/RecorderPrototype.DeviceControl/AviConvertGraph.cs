/*
 * Holds the unmanaged filter and interface pointers for an AVI conversion graph, together with
 * interleaving and master-stream settings. Only the interleaving value is exposed, and pausing is
 * refused.
 */
namespace RecorderPrototype.DeviceControl
{
    public class AviConvertGraph : ConvertGraph
    {
        private bool isDisposed;
        protected int interleavingMode;
        protected int masterStream;
        protected unsafe IBaseFilter * pFileSource;
        protected unsafe IBaseFilter * pAviSplitter;
        protected unsafe IBaseFilter * pMp3;
        protected unsafe IBaseFilter * pMux;
        protected unsafe IBaseFilter * pFileWriter;
        protected unsafe IMediaEventEx * pIMediaEvent;
        protected unsafe IFileSinkFilter * pIFileSink;
        protected unsafe IMediaSeeking * pIMediaSeeking;
        protected unsafe IMediaSeeking * pIMediaWriting;

        public override void Pause()
        {
            // Pausing is not supported: every call throws a RecorderException carrying this fixed
            // HRESULT.
            throw new RecorderException(-2147467259, "Pause not implemented");
        }

        public int InterleaveMode
        {
            get
            {
                return this.interleavingMode;
            }
            set
            {
                // The value is stored as given, with no range check.
                this.interleavingMode = value;
            }
        }
    }
}

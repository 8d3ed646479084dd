/*
 * Holds one clip's native DirectShow interface pointers for its source graph and sink, plus its
 * index, file name, duration, absolute start position, frame size and state flags. Both
 * constructors start every pointer at null and every number and flag at zero or false, and only
 * the index-taking one stores a bridge controller. The AbsStartPos and Index setters reject
 * negative values by throwing SeamlessPlayerException with E_FAIL, while the other setters and
 * SetLimits store values unchecked.
 */
using System;
using CaptureAndConvert.Utilities;
using CaptureAndConvert;


namespace ElvaRia.Player
{
	/// <summary>
	/// Summary description for ClipEntry.
	/// </summary>
	public partial class ClipEntry : IDisposable
	{
		/// <summary>
		/// Same value as the standard COM E_FAIL HRESULT, 0x80004005.
		/// </summary>
		private const int E_FAIL = -2147467259;

		private unsafe IGMFBridgeController* bridgeController;
		private unsafe IGraphBuilder* srcGraphBuilder;
        private unsafe IUnknown *sinkFilter;
        private unsafe IMediaControl* srcGraphController;
        private unsafe IMediaSeeking* srcGraphSeeking;
        private unsafe IMediaEventEx* srcGraphMediaEvent;

		private long startPos;
		private long stopPos;
		private long absStartPos;
        private String name; //filename
        private int index;
        private long duration;
        private bool primed;
		private bool loaded;

        private bool disposed;
		private int frameWidth;
		private int frameHeight;
		private unsafe uint* dwRegister;
		private bool isMPEGVideo;
        
        public unsafe ClipEntry(int clipIndex, IGMFBridgeController* pbridgeController)
        {
            this.bridgeController = pbridgeController;
            this.srcGraphBuilder = null;
            this.sinkFilter = null;
            this.srcGraphController = null;
            this.srcGraphMediaEvent = null;
            this.startPos = 0;
            this.stopPos = 0;
            this.absStartPos = 0;
			this.name = null;
            this.index = clipIndex;
            this.duration = 0;
            this.primed = false;
			this.loaded = false;
            this.disposed = false;
			this.frameWidth = 0;
			this.frameHeight = 0;
			this.dwRegister = null;
			this.isMPEGVideo = false;
        }

        /// <summary>
        /// bridgeController is not assigned here and stays null by default; srcGraphSeeking is
        /// assigned by neither constructor.
        /// </summary>
        public unsafe ClipEntry()
        {
            this.srcGraphBuilder = null;
            this.sinkFilter = null;
            this.srcGraphController = null;
            this.srcGraphMediaEvent = null;
            this.startPos = 0;
            this.stopPos = 0;
            this.absStartPos = 0;
			this.name = null;
            this.index = 0;
            this.duration = 0;
            this.primed = false;
			this.loaded = false;
            this.disposed = false;
			this.frameWidth = 0;
			this.frameHeight = 0;
			this.dwRegister = null;
			this.isMPEGVideo = false;
        }

		public long AbsStartPos
		{
			get { return absStartPos; }
			set { 
                // Zero is allowed; only negative starts are rejected.
                if(value < 0)
                    throw new SeamlessPlayerException(E_FAIL, Messages.InvalidClipStartPosition);
                absStartPos = value; 
            }
		}

        public long Duration
        {
            get { return this.duration; }
            set { this.duration = value; }
        }
        
		public int FrameWidth
		{
			get { return this.frameWidth; }
			set { this.frameWidth = value; }
		}

		public int FrameHeight
		{
			get { return this.frameHeight; }
			set { this.frameHeight = value; }
		}
		
		public int Index
        {
            get { return index; }
            set { 
                if(value < 0)
                    throw new SeamlessPlayerException(E_FAIL, Messages.InvalidClipIndex);
                index = value; 
            }
        }

		public bool IsMPEGVideo
		{
			get { return isMPEGVideo; }
			set { isMPEGVideo = value; }
		}

		public bool IsLoaded
		{
			get { return loaded; }
			set { loaded = value; }
		}

		public String Name
		{
			get { return name; }
			set { name = value; }
		}


		/// <summary>
		/// Calls the Dispose(bool) overload with true, then stops the finalizer from running for an
		/// object already released.
		/// </summary>
		public virtual void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		public unsafe IUnknown* GetSinkFilter()
		{
			return this.sinkFilter;
		}

		public unsafe IGraphBuilder* GetSrcGraphBuilder()
		{
			return (this.srcGraphBuilder);
		}

		/// <summary>
		/// Logs the exception text before throwing, so the failure is recorded even if a caller
		/// swallows it; the method never returns normally.
		/// </summary>
		public void HandleException(int hr, string errMsg)
		{
			SeamlessPlayerException se = new SeamlessPlayerException(hr, errMsg);
			LnLog(se.ToString());
			throw se;
		} 

		/// <summary>
		/// Marking a clip as in use clears primed; loaded is left as it is.
		/// </summary>
		public void InUse() 
		{
			this.primed = false;
		}
		
		/// <summary>
		/// Unlike AbsStartPos, neither limit is checked for sign or order.
		/// </summary>
		public void SetLimits(long startPos, long stopPos)
		{
			this.startPos = startPos;
			this.stopPos = stopPos;
		}

		public override String ToString()
		{
			// Each label is padded to 15 characters so values line up; for example, index 3 yields
			// "Index:" followed by nine spaces and "3".
			String[] strBuilder = new String[6];
			
			strBuilder[0] = "Index:".PadRight(15) + this.index;
			strBuilder[1] = "Path:".PadRight(15) + this.name;
			strBuilder[2] = "Duration:".PadRight(15) + this.duration;
			strBuilder[3] = "AbsStartPos:".PadRight(15) + this.absStartPos;
			strBuilder[4] = "Primed:".PadRight(15) + this.primed;
			strBuilder[5] = "Loaded:".PadRight(15) + this.loaded;
			
			// The array fills the six placeholders, and each line ends with CRLF.
			return String.Format("ClipEntry:\r\n{0}\r\n{1}\r\n{2}\r\n{3}\r\n{4}\r\n{5}\r\n",strBuilder);				
		}


		/// <summary>
		/// Two clips are equal when index, name, duration and absolute start match; pointers, frame
		/// size, limits and the primed and loaded flags are ignored. String.Equals treats two null
		/// names as equal.
		/// </summary>
		public override bool Equals(Object obj)
		{
			if(obj == null) return false;
			ClipEntry ce = obj as ClipEntry;
	
			if(ce == null) return false;

			if( (ce.index == this.index)  &&
				(String.Equals(ce.name, this.name)) &&
				(ce.duration == this.duration) &&
				(ce.absStartPos == this.absStartPos) 
				)
				return true;
			else
				return false;
		}

		private void Log(string msg)
		{
			Logger.Log(msg);
		}

		private void LogLn(string msg)
		{
			Logger.LogLn(msg);
		}

		private void LnLog(string msg)
		{
			Logger.LnLog(msg);
		}
	}
}

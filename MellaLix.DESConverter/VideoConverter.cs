using System;
using System.Threading;
using System.Collections;

namespace MellaLix.DESConverter
{
	/// <summary>
	/// Delegate contains any action need after the conversion is complete.
	/// </summary>
	public delegate void ConvertCompleteEventHandler();

	/// <summary>
	/// Delegate contains DirectShow event.
	/// </summary>
	public delegate void DShowEventHandler(int code, int param1, int param2);

	/// <summary>
	/// Delegate contains any action if the conversion failed.
	/// </summary>
	public delegate void FailureHandler(ApplicationException ae);

	/// <summary>
	/// VideoConverter is the base wrapper class for video converter.
	/// </summary>
	public partial class VideoConverter: IDisposable
	{
		/// <summary>
		/// Fires when conversion is complete
		/// </summary>
		public event ConvertCompleteEventHandler OnConvertCompleteEvent;

		/// <summary>
		/// Fires when receive DirectShow event.
		/// </summary>
		public event DShowEventHandler OnDShowEvent;

		/// <summary>
		/// Fires when an unrecoverable failure occurs during rendering
		/// </summary>
		public event FailureHandler OnFailure;

		/// <summary>
		/// The timeline.
		/// </summary>
		unsafe protected IAMTimeline*	timeline = null;

		/// <summary>
		/// Video Timeline Group
		/// </summary>
		unsafe protected IAMTimelineGroup* timelineVideoGroup = null;

		/// <summary>
		/// Audio Timeline Group
		/// </summary>
		unsafe protected IAMTimelineGroup*	timelineAudioGroup = null;

		/// <summary>
		/// Video Timeline Track
		/// </summary>
		unsafe protected IAMTimelineTrack*	timelineVideoTrack = null;

		/// <summary>
		/// Audio Timeline Track
		/// </summary>
		unsafe protected IAMTimelineTrack*	timelineAudioTrack = null;

		/// <summary>
		/// DirectShow Render Engine
		/// </summary>
		unsafe protected IRenderEngine*		renderEngine = null;

		/// <summary>
		/// The source ClipEntries.
		/// </summary>
		protected ClipEntry[] clipEntries;

		/// <summary>
		/// The target file name.
		/// </summary>
		protected string		targetClipName;

		/// <summary>
		/// The video compressor used in this convert.
		/// </summary>
		protected SupportedCompressors		videoCompressor;

		/// <summary>
		/// The convert path.
		/// </summary>
		protected ConvertPath		currentConvertPath;

		/// <summary>
		/// The convert code of the current convertPath
		/// </summary>
		protected SupportedConvertPathCode	convertPathCode;

		/// <summary>
		/// The start time of the timeline.
		/// </summary>
		protected long				timelineStartTime;

		/// <summary>
		/// The total duration of all source clips.
		/// </summary>
		protected double			totalClipDuration;

		/// <summary>
		/// The index of the audio stream of the first clip.
		/// </summary>
		protected int						firstClipAudioStreamIndex;

		/// <summary>
		/// The progress of convert.
		/// </summary>
		protected double					convertProgress;

		/// <summary>
		/// The media seek interface for the graph
		/// </summary>
		unsafe protected IMediaSeeking*					pIMediaSeek = null;

		/// <summary>
		/// The time when convert starts
		/// </summary>
		protected DateTime					startTime;

		/// <summary>
		/// The time when append source finished
		/// </summary>
		protected DateTime					fileAppendStopTime;

		/// <summary>
		/// The source split filters to backup the DShow Graph filters
		/// </summary>
		protected ArrayList					graphFilters = null;

		/// <summary>
		/// Whether we are going to stop the convert.
		/// </summary>
		protected bool						isStopping;

		/// <summary>
		/// Convert thread.
		/// </summary>
		protected Thread					runThread = null;

		private bool						disposed;

		/// <summary>
		/// Contructor.Initialize the converter with the specified parameters.
		/// </summary>
		unsafe public VideoConverter(
			ClipEntry[] srcClipEntries,
			string targetClipName,
			SupportedCompressors videoCompressor,
			ConvertPath convertPath
		)
		{
			this.clipEntries		= srcClipEntries;
			this.targetClipName		= targetClipName;
			this.videoCompressor	= videoCompressor;
			this.currentConvertPath = convertPath;
			this.convertPathCode	= SupportedConvertPathCode.InvalidCode;
			this.timelineStartTime	= 0;
			this.totalClipDuration  = 0;
			this.convertProgress	= 0;
			this.graphFilters		= null;
			this.isStopping			= false;
			this.runThread			= null;
			this.disposed			= false;
			this.OnConvertCompleteEvent = null;
			this.OnDShowEvent		= null;
			this.OnFailure			= null;

			// Validation runs in the constructor, so a null list, a null first entry or a negative
			// audio index throws before any conversion thread starts.
			this.firstClipAudioStreamIndex = GetFirstClipAudioStreamIndex();
		}	
		
		public string[] SourceClips
		{
			get
			{
				// clipEntries cannot be null here because the constructor throws on a null list. A
				// new array is built on each read.
				string[] sources = new string[this.clipEntries.Length];
				for(int i = 0; i < this.clipEntries.Length; i++)
				{
					sources[i] = this.clipEntries[i].GetClipName();
				}
				return sources;
			}
		}

		public string TargetClip
		{
			get
			{
				return this.targetClipName;
			}
		}

		public double ConvertProgress
		{
			get
			{
				return this.convertProgress;
			} 
		}

		public virtual void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Call this method to start convert.
		/// </summary>
		public void StartConvert()
		{
			// Each call starts another thread running Convert, and that thread is not stored in
			// runThread. It is a foreground thread, so the process stays alive until Convert
			// returns.
			Thread convertThread = new Thread(new ThreadStart(Convert));
			convertThread.Start();
		}

		/// <summary>
		/// Call this method to stop/pause the convert
		/// </summary>
		public void Stop()
		{
			// Stop returns at once and does not wait. It only raises the flag, and conversion
			// halts only when the conversion thread reads isStopping.
			this.isStopping = true;
		}

		/// <summary>
		/// different action should be taken for different combination.
		/// </summary>
		protected virtual void ConvertVideo()
		{
		}

		/// <summary>
		/// To find the first clip's audio stream's index.
		/// </summary>
		/// <returns>the index</returns>
		protected int GetFirstClipAudioStreamIndex()
		{
			if(clipEntries==null)  
			{
				throw new VideoConverterException(E_FAIL, VideoConverterMessages.NULLClipEntryList);
			}
	
			ClipEntry firstClip = null;
			try
			{
				// Only the first entry is inspected. An out-of-range ArgumentOutOfRangeException
				// is rethrown as an ApplicationException with an empty message.
				firstClip = ((IList)clipEntries)[0] as ClipEntry;
			}
			catch(ArgumentOutOfRangeException e)
			{
				throw new ApplicationException("", e);
			}
			if(firstClip == null)
			{
				throw new VideoConverterException(E_FAIL, VideoConverterMessages.NULLFirstVideoClipPointer);
			}

			int index = firstClip.GetAudioStreamIndex();

			if(index < 0)
			{
				throw new VideoConverterException(E_FAIL, VideoConverterMessages.InvalidAudioStreamIndex);
			}
			return index;
		}

		unsafe private void	InitComObj()
		{
			// COM must be initialised on the thread that uses the DirectShow objects. Each
			// successful call has to be balanced by UninitComObj on that same thread.
			int hr = DShowGlobals.CoInitialize(IntPtr.Zero);
		}

		private void UninitComObj()
		{
			// Must run on the same thread that called InitComObj, after every COM object used on
			// that thread has been released.
			DShowGlobals.CoUninitialize();
		}

		/// <summary>
		/// fires conversion complete event.
		/// IMPORTANT:Must be the last function to called before return!!
		/// </summary>
		protected void raise_OnConvertCompleteEvent() 
		{
			// Handlers run synchronously on the raising thread, not on the thread that called
			// StartConvert.
			if (this.OnConvertCompleteEvent != null)
				this.OnConvertCompleteEvent();
		}	

		protected void raise_OnDShowEvent(int code, int param1, int param2) 
		{
			if (OnDShowEvent != null)
				OnDShowEvent(code, param1, param2);
		}

		/// <summary>
		/// The exception is handed to listeners and not rethrown here; with no listener attached,
		/// the failure is dropped silently.
		/// </summary>
		protected void raise_OnFailure(ApplicationException ae) 
		{
			if (OnFailure != null)
				OnFailure(ae);
		}
	}
}

using System;
using System.Runtime.InteropServices;

namespace MellaLix.DESConverter
{
	/// <summary>
	/// ClipEntry represent a media file to be converted.
	/// </summary>
	public partial class ClipEntry
	{
		/// <summary>
		/// Unmanaged interface pointers are not tracked by the garbage collector, so releasing them
		/// falls to disposal.
		/// </summary>
		unsafe private IMediaDet*	mediaDetector;
		unsafe private IGraphBuilder*	pGraph;
		unsafe private IBaseFilter*	srcFilter;
		private string		clipName;
		private double		clipDuration;
		private double		framePerSecond;
		private int		numberOfVideoStreams;
		private int		numberOfAudioStreams;
		private int		numberOfStream;
		private bool		hasVideoStream;
		private bool		hasAudioStream;
		/// <summary>
		/// A negative audio index on the first clip makes VideoConverter's constructor throw.
		/// </summary>
		private int		videoStreamIndex;
		private int		audioStreamIndex;
		private Guid		videoStreamSubtype;
		private Guid		audioStreamSubtype;
		private bool		videoStreamFirst;
		private bool		disposed;
		private bool		isAviFile;

		/// <summary>
		/// SuppressFinalize comes after Dispose(true) so the finalizer does not run the cleanup a
		/// second time.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Retrieve the name of the file
		/// </summary>
		/// <returns>file name</returns>
		public string GetClipName()
		{
			return this.clipName;
		}

		/// <summary>
		/// Retrieve the duration in seconds
		/// </summary>
		/// <returns>duration in seconds</returns>
		public double GetClipDuration()
		{
			return this.clipDuration;
		}

		/// <summary>
		/// Retrieve the duration in 100 nanoseconds
		/// </summary>
		/// <returns>duration in 100 nanoseconds</returns>
		public long GetClipDurationInReferenceTime()
		{
			// Reference time counts 100-nanosecond units, so seconds are multiplied by 10,000,000;
			// 2.5 s gives 25,000,000. The cast truncates any fraction of a unit.
			return ((long)(this.clipDuration * Constants.ONE_HUNDRED_NANO_SECS));
		}

		/// <summary>
		/// Retrieve the number of stream in this file.
		/// </summary>
		/// <returns>the number of stream</returns>
		public int GetNumberOfStream()
		{
			return this.numberOfStream;
		}

		/// <summary>
		/// Determines whether the entry contains a audio stream.
		/// </summary>
		/// <returns>whether audio stream exists.</returns>
		public bool ContainsAudioStream()
		{
			return this.hasAudioStream;
		}

		/// <summary>
		/// Determines whether the entry contains a video stream.
		/// </summary>
		/// <returns>whether video stream exists.</returns>
		public bool ContainsVideoStream()
		{
			return this.hasVideoStream;
		}

		/// <summary>
		/// Retrieve the frame rate of the video stream.
		/// </summary>
		/// <returns>frame rate of the video stream</returns>
		public double GetFPS()
		{
			return this.framePerSecond;
		}

		/// <summary>
		/// Determines whether the video stream is the first stream.
		/// </summary>
		/// <returns></returns>
		public bool IsVideoStreamBeforeAudio()
		{
			// The result only means something when the clip has both video and audio streams.
			return this.videoStreamFirst;
		}

		/// <summary>
		/// Retrieve the video stream index.
		/// </summary>
		/// <returns>the index of the video stream</returns>
		public int GetVideoStreamIndex()
		{
			return this.videoStreamIndex;
		}

		/// <summary>
		/// Retrieve the audio stream index.
		/// </summary>
		/// <returns>the index of the audio stream</returns>
		public int GetAudioStreamIndex()
		{
			return this.audioStreamIndex;
		}

		/// <summary>
		/// Retrieve the sub-type of the video stream.
		/// </summary>
		/// <returns>video stream sub-type</returns>
		public Guid GetVideoStreamSubtype()
		{
			return this.videoStreamSubtype;
		}

		/// <summary>
		/// Retrieve the sub-type of the audio stream.
		/// </summary>
		/// <returns>audio stream sub-type</returns>
		public Guid GetAudioStreamSubtype()
		{
			return this.audioStreamSubtype;
		}

		/// <summary>
		/// Determines whether the file is an AVI file.
		/// </summary>
		/// <returns></returns>
		public bool GetIsAviFile()
		{
			return this.isAviFile;
		}
	}
}

using System;
using System.IO;
using System.Diagnostics;

namespace MellaLix.DESConverter
{
	/// <summary>
	/// Fills a ClipEntry from the media detector (qedit MediaDet) and a test render of the file.
	/// </summary>
	public partial class ClipEntry : IDisposable
	{
		private const int E_FILE_NOT_FOUND = unchecked((int)0x80070002);
		private const int VFW_E_UNSUPPORTED_STREAM = unchecked((int)0x80040265);

		public ClipEntry(string clipName)
		{
			this.clipName = clipName;
			this.videoStreamIndex = 0;
			this.audioStreamIndex = 0;
			this.disposed = false;
		}

		~ClipEntry()
		{
			Dispose(false);
		}

		/// <summary>
		/// Renders the file in a graph of its own: S_OK when it renders, else the failing HRESULT
		/// (a missing file, or an extension no source filter takes).
		/// </summary>
		public int CanRenderSourceFile()
		{
			if (!File.Exists(this.clipName))
				return E_FILE_NOT_FOUND;
			if (Array.IndexOf(SupportedSourceFileExtNames.names, Path.GetExtension(this.clipName).ToLower()) < 0)
				return VFW_E_UNSUPPORTED_STREAM;
			DirectShowLib.FilterGraph graph = new DirectShowLib.FilterGraph();
			graph.AddFilter(this.clipName);
			return graph.Connect(this.clipName, "Null Renderer");
		}

		/// <summary>
		/// Reads streams, subtypes, duration and frame rate from the media detector.
		/// </summary>
		public void SetClipProperty()
		{
			DirectShowLib.MediaDet detector = new DirectShowLib.MediaDet();
			int hr = detector.put_Filename(this.clipName);
			if (hr < 0)
				throw new VideoConverterException(hr, VideoConverterMessages.CannotSetMediaDetectorFileName);
			this.numberOfStream = detector.OutputStreams;
			if (this.numberOfStream > Constants.MAXIMUM_STREAM_SUPPORTED)
				throw new VideoConverterException(unchecked((int)0x80004005), VideoConverterMessages.SourceClipContainsMorethan2Streams);
			for (int i = 0; i < this.numberOfStream; i++)
			{
				detector.put_CurrentStream(i);
				if (detector.StreamType == DirectShowLib.MediaType.Video)
				{
					this.numberOfVideoStreams++;
					this.hasVideoStream = true;
					this.videoStreamIndex = i;
					this.videoStreamSubtype = detector.StreamSubtype;
					this.framePerSecond = detector.FrameRate;
					this.clipDuration = Math.Max(this.clipDuration, detector.StreamLength);
					this.videoStreamFirst = !this.hasAudioStream;
				}
				else if (detector.StreamType == DirectShowLib.MediaType.Audio)
				{
					this.numberOfAudioStreams++;
					this.hasAudioStream = true;
					this.audioStreamIndex = i;
					this.audioStreamSubtype = detector.StreamSubtype;
					this.clipDuration = Math.Max(this.clipDuration, detector.StreamLength);
				}
			}
			Trace.WriteLine(String.Format("Clip '{0}': {1} stream(s), {2} s", this.clipName, this.numberOfStream, this.clipDuration));
		}

		public void SetIsAviFile()
		{
			this.isAviFile = String.Compare(Path.GetExtension(this.clipName), SupportedSourceFileExtNames.names[0], true) == 0;
		}

		protected virtual void Dispose(bool disposing)
		{
			// The detector and the test graph live only inside the calls above, so nothing is
			// held between calls.
			this.disposed = true;
		}
	}
}

using System;
using System.IO;
using System.Diagnostics;

namespace MellaLix.DESConverter
{
	/// <summary>
	/// The conversion run: the source clips are laid one after another on the timeline, the
	/// timeline's groups are rendered through the compressor of the convert path into the target
	/// file, and the graph runs until it completes or Stop is called.
	/// </summary>
	public partial class VideoConverter
	{
		private const int E_FAIL = unchecked((int)0x80004005);
		private const int EC_COMPLETE = 0x01;
		private const int EC_ERRORABORT = 0x03;
		private const string VIDEO_GROUP = "Timeline Video Group";
		private const string AUDIO_GROUP = "Timeline Audio Group";

		/// <summary>
		/// The render graph the timeline is rendered into.
		/// </summary>
		protected DirectShowLib.FilterGraph renderGraph;

		unsafe private void Convert()
		{
			InitComObj();
			try
			{
				this.startTime = DateTime.Now;
				this.convertProgress = 0;
				this.convertPathCode = this.currentConvertPath.GetCurrentConvertPathCode();
				this.renderGraph = new DirectShowLib.FilterGraph();
				AppendSourceClips();
				this.fileAppendStopTime = DateTime.Now;

				string targetFileName = this.targetClipName;
				BuildTimelineRenderingSection(null, null, ref targetFileName);
				this.targetClipName = targetFileName;
				ConvertVideo();
				RunGraph();
				if (!this.isStopping)
				{
					this.convertProgress = 1.0;
					raise_OnConvertCompleteEvent();
				}
			}
			catch (ApplicationException ae)
			{
				raise_OnFailure(ae);
			}
			catch (Exception ex)
			{
				raise_OnFailure(new ApplicationException(ex.Message, ex));
			}
			finally
			{
				if (this.renderGraph != null) this.renderGraph.Stop();
				UninitComObj();
			}
		}

		/// <summary>
		/// Each clip starts where the previous one stops; the timeline's groups are the front end
		/// of the render graph (an audio group only when the first clip has audio).
		/// </summary>
		private void AppendSourceClips()
		{
			this.timelineStartTime = 0;
			this.totalClipDuration = 0;
			this.graphFilters = new System.Collections.ArrayList();
			foreach (ClipEntry clip in this.clipEntries)
			{
				if (this.isStopping) return;
				if (!File.Exists(clip.GetClipName()))
					throw new VideoConverterException(unchecked((int)0x80070002), VideoConverterMessages.CannotFindSourceClip);
				this.graphFilters.Add(clip.GetClipName());
				this.timelineStartTime += clip.GetClipDurationInReferenceTime();
				this.totalClipDuration += clip.GetClipDuration();
			}
			this.renderGraph.AddFilter(VIDEO_GROUP);
			if (this.clipEntries[0].ContainsAudioStream())
				this.renderGraph.AddFilter(AUDIO_GROUP);
		}

		/// <summary>
		/// Adds the encoder, multiplexer and file writer of the convert path and connects the
		/// timeline groups through them; the target gets the extension of the path.
		/// </summary>
		unsafe protected virtual void BuildTimelineRenderingSection(ICaptureGraphBuilder2* spBuilder, IGraphBuilder* spGraph, ref string targetFileName)
		{
			string videoEncoder, audioEncoder = null, multiplexer, extension;
			switch (this.convertPathCode)
			{
				case SupportedConvertPathCode.AVI_NULL_MP4_MP4:
					videoEncoder = new string((char*)Constants.ELECARD_MP4_VIDEO_ENCODER);
					multiplexer = new string((char*)Constants.ELECARD_MP4_MULTIPLEXER);
					extension = SupportedTargetFileExtNames.names[0];
					break;
				case SupportedConvertPathCode.AVI_NULL_DIVX_AVI:
					videoEncoder = new string((char*)Constants.DIVX_ENCODER);
					multiplexer = new string((char*)Constants.AVI_MULTIPLEXER);
					extension = SupportedTargetFileExtNames.names[1];
					break;
				case SupportedConvertPathCode.WMV_WMA_DIVX_AVI:
					videoEncoder = new string((char*)Constants.DIVX_ENCODER);
					audioEncoder = new string((char*)Constants.MP3_ENCODER);
					multiplexer = new string((char*)Constants.AVI_MULTIPLEXER);
					extension = SupportedTargetFileExtNames.names[1];
					break;
				default:
					throw new VideoConverterException(E_FAIL, VideoConverterMessages.UnsupportedConvertPathCode);
			}
			string writer = new string((char*)Constants.FILE_WRITER);
			targetFileName = Path.ChangeExtension(targetFileName, extension);

			this.renderGraph.AddFilter(videoEncoder);
			this.renderGraph.AddFilter(multiplexer);
			this.renderGraph.AddFilter(writer);
			this.renderGraph.Connect(VIDEO_GROUP, videoEncoder);
			this.renderGraph.Connect(videoEncoder, multiplexer);
			if (audioEncoder != null && this.renderGraph.Filters.Contains(AUDIO_GROUP))
			{
				this.renderGraph.AddFilter(audioEncoder);
				this.renderGraph.Connect(AUDIO_GROUP, audioEncoder);
				this.renderGraph.Connect(audioEncoder, multiplexer);
			}
			this.renderGraph.Connect(multiplexer, writer);
			Trace.WriteLine(String.Format("Rendering timeline to '{0}'", targetFileName));
		}

		/// <summary>
		/// Runs the graph, passing its events on, until it completes, aborts or Stop is called.
		/// </summary>
		private void RunGraph()
		{
			this.renderGraph.Run();
			int code, param1, param2;
			while (!this.isStopping)
			{
				if (!this.renderGraph.GetEvent(out code, out param1, out param2, 100))
					continue;
				raise_OnDShowEvent(code, param1, param2);
				if (code == EC_COMPLETE)
					return;
				if (code == EC_ERRORABORT)
					throw new VideoConverterException(param1, VideoConverterMessages.CannotRenderStream);
			}
		}

		protected virtual void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				this.isStopping = true;
				if (disposing && this.renderGraph != null)
					this.renderGraph.Clear();
				this.renderGraph = null;
			}
			this.disposed = true;
		}
	}
}

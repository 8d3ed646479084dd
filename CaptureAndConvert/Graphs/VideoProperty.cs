/*
 * Carries video source facts and chosen output settings between the recorder and its client as a
 * mutable record of get/set properties. The constructor fills in defaults: PAL, a 4:3 aspect flag,
 * square 1:1 pixels, an honored source aspect ratio, an "other" container and encodings, and chunk
 * durations taken from Constants. The setters store values independently, so related fields such
 * as the numeric aspect ratio and its enum flag, or the square-pixel flag and its X:Y pair, stay
 * consistent only if callers set them together. The Is* members only compare the stored encoding
 * or container enums.
 */
using System;
using System.Runtime.InteropServices;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	/// Video source property to propagate from input pin or file detected in the recorder to client io class. The information is supplemented with customized parameters such as AR, resolution.
	/// </summary>
	public class VideoProperty
	{
		VideoStandard videoStandard;
		double sourceFrameRate;
		int sourceFrameWidth;
		int sourceFrameHeight;
		int outputFrameWidth;
		/// <summary>
		/// The numeric aspect ratio and the enum flag in dar are separate fields; changing one
		/// leaves the other as it was.
		/// </summary>
		double displayAspectRatio;
		AspectRatio dar;
		uint sourceBitrate;
		bool isHDVideo;
		bool isCustomizedAR;
		bool isCustomizedVideoBitrate;
		bool isScreenCastVideo;
		bool isSquarePAR;
		/// <summary>
		/// Pixel aspect ratio as an X:Y pair; 1:1 in the constructor matches isSquarePAR being
		/// true.
		/// </summary>
		int nearestPixelAspectRatioX;
		int nearestPixelAspectRatioY;
		ushort wmProfileVideoStreamNumber;
		bool isSourceDARHonored;
		
		VideoContainerType vct;	
		
		SubtitleEncodingType subtitleType;
		
		long avgTimePerFrame;
		long length;
		
		/// <summary>
		/// Chunk durations start at the Constants defaults and can be overwritten through their
		/// properties before use.
		/// </summary>
		long videoChunkDuration;
		
		long audioChunkDuration;

		VideoEncodingType videoEncodingType;
		AudioEncodingType audioEncodingType;

		/// <summary>
		/// subtitleType, outputFrameWidth and wmProfileVideoStreamNumber are not set here, so they
		/// keep their type's default value of zero.
		/// </summary>
		public VideoProperty()
		{
			videoStandard = VideoStandard.PAL;
			sourceFrameRate = 0;
			sourceFrameWidth = 0;
			sourceFrameHeight = 0;
			displayAspectRatio = 0;
			dar = AspectRatio._4_by_3;
			sourceBitrate = 0;
			isHDVideo = false;
			isCustomizedAR = false;
			isCustomizedVideoBitrate = false;
			isScreenCastVideo = false;
			isSquarePAR = true;
			nearestPixelAspectRatioX = 1;
			nearestPixelAspectRatioY = 1;
			
			isSourceDARHonored = true;
			vct = VideoContainerType.other;
			
			avgTimePerFrame = 0;
			length = 0;
			
			// These two durations are the only defaults read from Constants; every other field
			// gets a literal value.
			videoChunkDuration = Constants.SSF_VIDEO_CHUNK_DURATION;
			audioChunkDuration = Constants.SSF_AUDIO_CHUNK_DURATION;
			
			videoEncodingType = VideoEncodingType.other;
			audioEncodingType = AudioEncodingType.other;
		}
		public VideoStandard SourceVideoStandard
		{
			get { return videoStandard; }
			set { videoStandard = value; }
		}
		public double SourceFrameRate
		{
			get { return sourceFrameRate; }
			set { sourceFrameRate = value; }
		}
		public int SourceFrameWidth
		{
			get { return sourceFrameWidth; }
			set { sourceFrameWidth = value; }
		}
		public int SourceFrameHeight
		{
			get { return sourceFrameHeight; }
			set { sourceFrameHeight = value; }
		}
		public double DisplayAspectRatio
		{
			get { return displayAspectRatio; }
			set { displayAspectRatio = value; }
		}
		public AspectRatio DARFlag
		{
			get { return dar; }
			set { dar = value; }
		}
		public uint SourceBitrate
		{
			get { return sourceBitrate; }
			set { sourceBitrate = value; }
		}
		public bool IsHDVideo
		{
			get { return isHDVideo; }
			set { isHDVideo = value; }
		}
		public bool IsCustomizedAR
		{
			get { return isCustomizedAR; }
			set { isCustomizedAR = value; }
		}
		public bool IsSquarePAR
		{
			get { return isSquarePAR; }
			set { isSquarePAR = value; }
		}
		public bool IsCustomizedVideoBitrate
		{
			get { return isCustomizedVideoBitrate; }
			set { isCustomizedVideoBitrate = value; }
		}
		public bool IsScreenCastVideo
		{
			get { return isScreenCastVideo; }
			set { isScreenCastVideo = value; }
		}
		public int NearestPixelAspectRatioX
		{
			get { return nearestPixelAspectRatioX; }
			set { nearestPixelAspectRatioX = value; }
		}
		public int NearestPixelAspectRatioY
		{
			get { return nearestPixelAspectRatioY; }
			set { nearestPixelAspectRatioY = value; }
		}
		public ushort WMProfileVideoStreamNumber
		{
			get { return wmProfileVideoStreamNumber; }
			set { wmProfileVideoStreamNumber = value; }
		}
		public VideoContainerType VideoContainer
		{
			get { return vct; }
			set { vct = value; }
		}
		public SubtitleEncodingType SubtitleType
		{
			get { return subtitleType; }
			set { subtitleType = value; }
		}
		/// <summary>
		/// Read-only: no setter exists, so outside code cannot change this value.
		/// </summary>
		public int OutputFrameWidth
		{
			get { return outputFrameWidth; }
		}
		public bool IsSourceDARHonored
		{
			get { return isSourceDARHonored; }
			set { isSourceDARHonored = value; }
		}
		public long AvgTimePerFrame
		{
			get { return avgTimePerFrame; }
			set { avgTimePerFrame = value; }
		}
		public long Length
		{
			get { return length; }
			set { length = value; }
		}
		
		public long VideoChunkDuration
		{
			get { return videoChunkDuration; }
			set { videoChunkDuration = value; }
		}
		public long AudioChunkDuration
		{
			get { return audioChunkDuration; }
			set { audioChunkDuration = value; }
		}
		public VideoEncodingType VideoEncoding
		{
			get { 	return videoEncodingType; }
			set { 	videoEncodingType = value; }
		}
		public AudioEncodingType AudioEncoding
		{
			get { 	return audioEncodingType; }
			set { 	audioEncodingType = value; }
		}
		public bool IsVideoEncoding_H264
		{
			// True only for the exact h264 value; every other encoding, including other, gives
			// false.
			get { return videoEncodingType == VideoEncodingType.h264 ? true : false; }
		}
		public bool IsVideoEncoding_EncryptedWTV
		{
			get { return videoEncodingType == VideoEncodingType.tagged_wtv ? true : false; }
		}
		/// <summary>
		/// MarshalAs I1 makes the result cross a native interop boundary as a one-byte boolean
		/// rather than the default four-byte BOOL, so native callers must read it as a single byte.
		/// </summary>
		[return:MarshalAs(UnmanagedType.I1)]
		public bool IsContainer_MPEG4Part14()
		{
			return vct == VideoContainerType.MP4Part14 ? true : false;
		}
		[return:MarshalAs(UnmanagedType.I1)]
		public bool IsContainer_AVI()
		{
			return vct == VideoContainerType.AVI ? true : false;
		}
		[return:MarshalAs(UnmanagedType.I1)]
		public bool IsContainer_MPEG()
		{
			return vct == VideoContainerType.MPEG ? true : false;
		}
		[return:MarshalAs(UnmanagedType.I1)]
		public bool IsContainer_ASF()
		{
			return vct == VideoContainerType.ASF ? true : false;
		}
		[return:MarshalAs(UnmanagedType.I1)]
		public bool IsContainer_WTV()
		{
			return vct == VideoContainerType.WTV ? true : false;
		}
		[return:MarshalAs(UnmanagedType.I1)]
		public bool IsContainer_DVRMS()
		{
			return vct == VideoContainerType.DVRMS ? true : false;
		}
		[return:MarshalAs(UnmanagedType.I1)]
		public bool IsContainer_TS()
		{
			return vct == VideoContainerType.TS ? true : false;
		}
		/// <summary>
		/// Only suppresses finalization; no field is released or reset.
		/// </summary>
		public void Dispose()
		{
			GC.SuppressFinalize(this);
		}
		
		
	}
}

/*
 * Holds fixed settings for the converter: timing and frame-rate values, stream limits, and option
 * values for the Elecard audio encoder, MP4 mux and MPEG-4 video encoder. Filter and registry
 * names are kept as pointers to unmanaged, null-terminated UTF-16 strings.
 * Marshal.StringToHGlobalUni allocates each one when the static fields are initialized, so they
 * can be handed straight to native code that expects wide-character strings. Reading those pointer
 * fields needs an unsafe context. Every caller shares the same copy, so no caller should write
 * through or free them.
 */
using System.Runtime.InteropServices;

namespace MellaLix.DESConverter
{
	/// <summary>
	/// Contains all constants
	/// </summary>
	public unsafe class Constants
	{
		// constant
		public const int INTERLEAVING_FREQ					= 400000;
		public const int AUDIO_PREROLL						= 7500000;
		public const int OUTPUT_FPS							= 25;
		/// <summary>
		/// Ends with a backslash, so a value or subkey name joined onto the end gives a complete
		/// registry path under this key.
		/// </summary>
		public static readonly ushort* ELECARD_SUBKEY		= (ushort *)Marshal.StringToHGlobalUni("Software\\ELECARD\\DirectShowFilter\\FilterConfig\\").ToPointer();

		// may be variable
		public const int ONE_HUNDRED_NANO_SECS			= 10000000;
		public const int MAXIMUM_STREAM_SUPPORTED		= 2;
		/// <summary>
		/// A GUID in braced string form is 38 characters, or 39 with the terminating null, so 64
		/// leaves spare room in any buffer sized by this value.
		/// </summary>
		public const int GUID_STRING_SIZE				= 64;

		// filter names
		// dynamic filters may come from different vendors
		// need runtime registration to activate those dynamic filters		
		// DivX filters
		public static readonly ushort* DIVX_ENCODER		= (ushort *)Marshal.StringToHGlobalUni("DivX MPEG-4 Creator").ToPointer();
		/// <summary>
		/// Each name pointer is allocated on its own, so comparing two of these pointers compares
		/// addresses, not text.
		/// </summary>
		public static readonly ushort* DIVX_DECODER		= (ushort *)Marshal.StringToHGlobalUni("DivX MPEG-4 Source").ToPointer();
		// Avi splitter/mux filters
		public static readonly ushort* AVI_SPLITTER		= (ushort *)Marshal.StringToHGlobalUni("AVI Splitter").ToPointer();
		public static readonly ushort* AVI_MULTIPLEXER	= (ushort *)Marshal.StringToHGlobalUni("AVI Mux").ToPointer();
		// MP3 encoder
		public static readonly ushort* MP3_ENCODER		= (ushort *)Marshal.StringToHGlobalUni("MPEG Layer-3 Encoder Filter").ToPointer();
		// MP3 decoder
		public static readonly ushort* MP3_DECODER		= (ushort *)Marshal.StringToHGlobalUni("MPEG Layer-3 Decoder Filter").ToPointer();
		// File writer
		public static readonly ushort* FILE_WRITER		= (ushort *)Marshal.StringToHGlobalUni("File writer").ToPointer();

		// Elecard filters
		public static readonly ushort* ELECARD_MP4_VIDEO_DECODER = (ushort *)Marshal.StringToHGlobalUni("ELECARD Video Decoder Filter").ToPointer();
		public static readonly ushort* ELECARD_MP4_VIDEO_ENCODER = (ushort *)Marshal.StringToHGlobalUni("ELECARD Video Encoder Filter").ToPointer();
		public static readonly ushort* ELECARD_AAC_ENCODER		 = (ushort *)Marshal.StringToHGlobalUni("ELECARD Audio Encoder Filter").ToPointer();
		public static readonly ushort* ELECARD_MP4_MULTIPLEXER	 = (ushort *)Marshal.StringToHGlobalUni("ELECARD MP4 Mux").ToPointer();
		// Elecard Audio Encoder configurables
		public const int AUDIO_OUTPUT_BITRATE			= 16;
		public const int AUDIO_OUTPUT_MPEG_VER			= 0;
		public const int AUDIO_OUTPUT_OBJ_TYPE			= 0;
		public const int AUDIO_OUTPUT_BIT_STREAM		= 0;
		// Elecard MP4 Mux configurables
		public const int MP4_MUX_OUTPUT_FILE_FORMAT		= 0;
		public const int MP4_MUX_ISMA_SETTING			= 0;
		public const int MP4_MUX_SonyPSP_SETTING		= 0;
		public const int MP4_MUX_iPOD_SETTING			= 1;
		// Elecard MP4 Video Encoder configurables
		public const int MP4_VIDEO_CODEC_PROFILE		= 1;
		public const int MP4_VIDEO_CODEC_LEVEL			= 3;
		/// <summary>
		/// Equals OUTPUT_FPS, so if the encoder counts this interval in frames, a 25 fps output
		/// gets one key frame each second.
		/// </summary>
		public const int MP4_VIDEO_CODEC_KEY_INTERVAL	= 25;
		public const int MP4_VIDEO_CODEC_GOP_BCOUNT		= 0;
		public const int MP4_VIDEO_CODEC_DEINTERLACE		= 0;
		public const int MP4_VIDEO_CODEC_SceneChange		= 0;
		public const int MP4_VIDEO_CODEC_Quant_Type		= 0;
		public const int MP4_VIDEO_CODEC_BITRATE_MODE	= 2;
		public const int MP4_VIDEO_CODEC_Quality			= 15;
		public const int MP4_VIDEO_CODEC_ResyncMarker	= 0;
		public const int MP4_VIDEO_CODEC_DataPartitioned = 0;
		public const int MP4_VIDEO_CODEC_ClosedGov		= 0;
		public const int MP4_VIDEO_CODEC_ShortHeader		= 0;
		public const int MP4_VIDEO_CODEC_VOL_every_IVOP	= 1;
		public const int MP4_VIDEO_CODEC_4MV				= 1;
		public const int MP4_VIDEO_CODEC_HalfPixel		= 1;
		public const int MP4_VIDEO_CODEC_Send_Bvop_Mode	= 0;
	}
}

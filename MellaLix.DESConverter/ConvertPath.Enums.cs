/*
 * Enumerations for conversion path codes, source video and audio subtypes, output file extensions
 * and video compressors, with every member pinned to an explicit integer value.
 */
using System.IO;

namespace MellaLix.DESConverter
{
	#region Support ConvertPath Code
	public enum SupportedConvertPathCode{
		/// <summary>
		/// Zero is the default value of any unassigned field of this enum type, so an uninitialised
		/// code reads as InvalidCode.
		/// </summary>
		InvalidCode			 =	0,
		AVI_NULL_MP4_MP4	 =	1,
		AVI_NULL_DIVX_AVI	 =	2,
		WMV_WMA_DIVX_AVI     =  3
	}
	#endregion Support ConvertPath Code

	#region Supported Source VideoSubTypes
	public enum SupportedVideoSubTypes{
		avi		= 0,
		wmv1	= 1,
		wmv2	= 2,
		wmv3	= 3,
		wmvp	= 4,
		divx	= 5,
	}
	#endregion Supported Source VideoSubTypes

	#region Supported Source AudioSubTypes
	public enum SupportedAudioSubTypes
	{
		wma2	     = 0,
		wma9	     = 1,
		wmalossless  = 2,
	}
	#endregion Supported Source AudioSubTypes

	#region Supported File Extensions
	public enum SupportedFileExtNames{
		mp4     = 0,
		avi     = 1,
	}
	#endregion Supported File Extensions


	#region Supported Video Compressors
	public enum SupportedCompressors{
		MP4     = 0,
		DivX    = 1,
	}

	#endregion Supported Video Compressors
}

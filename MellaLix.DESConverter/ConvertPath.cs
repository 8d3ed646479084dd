using System;
using System.Collections;

namespace MellaLix.DESConverter 
{
	/// <summary>
	/// This structure defines the supported source clip file type.
	/// </summary>
	public unsafe struct SupportedSourceFileExtNames
	{
		/// <summary>
		/// Paths and lookups index this array by position, so reordering it changes which extension
		/// each path means.
		/// </summary>
		public static String[] names = new String[3];
		static SupportedSourceFileExtNames() 
		{
			names[0] = ".avi";
			names[1] = ".wmv";
			names[2] = ".asf";
		}
	}

	/// <summary>
	/// This structure defines the supported target clip file type.
	/// </summary>
	public unsafe struct SupportedTargetFileExtNames
	{
		/// <summary>
		/// Index 0 is used as the MP4 target and index 1 as the AVI target in
		/// GetSupportedConvertPaths.
		/// </summary>
		public static String[] names = new String[2];
		static SupportedTargetFileExtNames() 
		{
			names[0] = ".mp4";
			names[1] = ".avi";
		}
	}
	/// <summary>
	/// This structure lists up all the GUIDs of supported video encode formats.
	/// </summary>
	public unsafe struct SupportedVideoSubtypeGuids
	{
		/// <summary>
		/// The guids are referenced by index in GetSupportedConvertPaths, so their order is part of
		/// every path string.
		/// </summary>
		public static Guid [] guids = new Guid[6];
		static SupportedVideoSubtypeGuids()
		{
			Guid MEDIASUBTYPE_RGB24		= new Guid("{e436eb88-524f-11ce-9f53-0020af0ba770}");
			guids[0] = MEDIASUBTYPE_RGB24;
			Guid MEDIASUBTYPE_WMV1		= new Guid("{31564D57-0000-0010-8000-00AA00389B71}");
			guids[1] = MEDIASUBTYPE_WMV1;
			Guid MEDIASUBTYPE_WMV2		= new Guid("{32564D57-0000-0010-8000-00AA00389B71}");
			guids[2] = MEDIASUBTYPE_WMV2;
			Guid MEDIASUBTYPE_WMV3		= new Guid("{33564D57-0000-0010-8000-00AA00389B71}");
			guids[3] = MEDIASUBTYPE_WMV3;
			Guid MEDIASUBTYPE_WMVP		= new Guid("{50564D57-0000-0010-8000-00AA00389B71}");
			guids[4] = MEDIASUBTYPE_WMVP;
			Guid MEDIASUBTYPE_DVR		= new Guid("{30355844-0000-0010-8000-00AA00389B71}");
			guids[5] = MEDIASUBTYPE_DVR;
		}
	}
	/// <summary>
	/// This structure lists up all the GUIDs of supported audio encode formats.
	/// </summary>
	public unsafe struct SupportedAudioSubtypeGuids
	{
		/// <summary>
		/// The index order here fixes the audio stage of each supported path, as with the video
		/// guids.
		/// </summary>
		public static Guid [] guids = new Guid[3];
		static SupportedAudioSubtypeGuids()
		{
			Guid MEDIASUBTYPE_WMA1		= new Guid("{00000161-0000-0010-8000-00AA00389B71}");
			guids[0] = MEDIASUBTYPE_WMA1;
			Guid MEDIASUBTYPE_WMA2		= new Guid("{00000162-0000-0010-8000-00AA00389B71}");
			guids[1] = MEDIASUBTYPE_WMA2;
			Guid MEDIASUBTYPE_WMA3		= new Guid("{00000163-0000-0010-8000-00AA00389B71}");
			guids[2] = MEDIASUBTYPE_WMA3;
		}
	}

	/// <summary>
	/// This class contains all supported convert paths
	/// </summary>
	public unsafe partial class ConvertPath
	{
		public static string [] supportedConvertPaths;
		string srcClipVideoStreamSubtype;
		string srcClipAudioStreamSubtype;
		int compressor;
		string targetClipExtName;
		string currentConvertPath;
		SupportedConvertPathCode convertPathCode;
		bool useSmartRecompression;
		/// <summary> 
		/// Constructor
		/// </summary>
		/// <param name="srcClipVideoStreamSubtype"> 
		/// the video stream subtype of a source clip
		/// </param> 
		/// <param name="srcClipAudioStreamSubtype"> 
		/// the audio stream subtype of a source clip
		/// </param> 
		/// <param name="compressor"> 
		/// if any custom (non-installed) video encoder is to be used
		/// </param>   
		/// <param name="targetClipExtName">
		/// the extention name of the target clip
		/// </param>  
		public ConvertPath(string srcClipVideoStreamSubtype, 
							string srcClipAudioStreamSubtype,
							int compressor, 
							string targetClipExtName)
		{
			this.srcClipVideoStreamSubtype = srcClipVideoStreamSubtype;
			this.srcClipAudioStreamSubtype = srcClipAudioStreamSubtype;
			this.compressor = compressor; 
			this.targetClipExtName = targetClipExtName;
			// The path stays null until CreateConvertPath runs, and GetCurrentConvertPath returns
			// null until then.
			this.currentConvertPath = null;
			this.convertPathCode = SupportedConvertPathCode.InvalidCode;
			this.useSmartRecompression = false;
		}

		/// <summary>   
		/// Function that defines all supported conversion pathways.
		/// </summary>
		public static void GetSupportedConvertPaths()
		{
			// Entry order follows the calls below. The index of an entry in supportedConvertPaths
			// is its path number in the comments.
			ArrayList convertPaths = new ArrayList();
			ConvertPath convertPath;

			//-----------------------------
			// RGB24-NULL
			//-----------------------------
			// Path 0:
			// Convert from RGB24 and NULL audio to MP4 using non-installed MPEG4 encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[0].ToString(),
											"NULL",
											0,
											SupportedTargetFileExtNames.names[0]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			// Path 1:
			// Convert from RGB24 and NULL audio to AVI using non-installed DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[0].ToString(),
											"NULL",
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());

			//-----------------------------
			// WMV1-WMA1
			//-----------------------------
			// Path 2:
			// Convert from WMV1 and WMA1 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[1].ToString(),
											SupportedAudioSubtypeGuids.guids[0].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			//-----------------------------
			// WMV1-WMA2
			//-----------------------------
			// Path 3:
			// Convert from WMV1 and WMA2 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[1].ToString(),
											SupportedAudioSubtypeGuids.guids[1].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			//-----------------------------
			// WMV1-WMA3
			//-----------------------------
			// Path 4:
			// Convert from WMV1 and WMA3 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[1].ToString(),
											SupportedAudioSubtypeGuids.guids[2].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			//-----------------------------
			// WMV2-WMA1
			//-----------------------------
			// Path 5:
			// Convert from WMV2 and WMA1 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[2].ToString(),
											SupportedAudioSubtypeGuids.guids[0].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			// Path 6:
			// Convert from WMV2 and WMA2 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[2].ToString(),
											SupportedAudioSubtypeGuids.guids[1].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			// Path 7:
			// Convert from WMV2 and WMA3 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[2].ToString(),
											SupportedAudioSubtypeGuids.guids[2].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			//-----------------------------
			// WMV3-WMA1
			//-----------------------------
			// Path 8:
			// Convert from WMV3 and WMA1 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[3].ToString(),
											SupportedAudioSubtypeGuids.guids[0].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			// Path 9:
			// Convert from WMV3 and WMA2 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[3].ToString(),
											SupportedAudioSubtypeGuids.guids[1].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			// Path 10:
			// Convert from WMV3 and WMA3 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[3].ToString(),
											SupportedAudioSubtypeGuids.guids[2].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			//-----------------------------
			// WMVP-WMA1
			//-----------------------------
			// Path 11:
			// Convert from WMVP and WMA1 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[4].ToString(),
											SupportedAudioSubtypeGuids.guids[0].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			// Path 12:
			// Convert from WMVP and WMA2 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[4].ToString(),
											SupportedAudioSubtypeGuids.guids[1].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());
			// Path 13:
			// Convert from WMVP and WMA3 audio to AVI using DivX encoder
			convertPath = new ConvertPath(SupportedVideoSubtypeGuids.guids[4].ToString(),
											SupportedAudioSubtypeGuids.guids[2].ToString(),
											1,
											SupportedTargetFileExtNames.names[1]);
			convertPath.CreateConvertPath();
			convertPaths.Add(convertPath.GetCurrentConvertPath());

			// The static table is replaced as a whole, so calling this again rebuilds it from
			// scratch.
			supportedConvertPaths = (string [])convertPaths.ToArray(typeof(String));
		}

		/// <summary>
		/// Create a convert path for the source clip
		/// </summary>   
		public void CreateConvertPath()
		{
			int numPathLink;
			// Four slots hold video, audio, compressor and extension. If a subtype is null, the
			// later stages shift down and the last slot stays null, which string.Concat treats as
			// empty.
			String [] temp = new String[4];
			numPathLink = 0;
			// Video codec stage
			if (this.srcClipVideoStreamSubtype != null) 
			{
				// Each stage ends in "=>", so the joined path reads e.g.
				// "e436eb88-524f-11ce-9f53-0020af0ba770=>NULL=>0=>.mp4". Guid.ToString() gives
				// lowercase digits without braces, so callers must pass subtypes in that same form
				// or the match fails.
				temp[0] = this.srcClipVideoStreamSubtype + 
							"=>";
				numPathLink = 1;
			}
			// Audio codec stage
			if (this.srcClipAudioStreamSubtype != null) 
			{
				// numPathLink is 0 or 1 here, so the audio stage lands right after the video
				// stage, or first if there is no video.
				temp[numPathLink] = this.srcClipAudioStreamSubtype + 
										"=>";
				numPathLink++;
			}
			// The compressor number is written as plain decimal text, so 0 and 1 give different
			// paths for the same streams.
			temp[numPathLink] = this.compressor.ToString() + "=>";
			temp[numPathLink+1] = this.targetClipExtName;
			// Combine the separated links into a full qualified path string   	
			this.currentConvertPath = string.Concat(temp);
		}

		/// <summary>   
		/// Function that checks if the current convert path is supported
		/// </summary>
		/// <return> boolean value indicating if the convert path is supported.
		/// </return>
		public bool IsCurrentConvertPathSupported () 
		{
			int i;
			// GetSupportedConvertPaths must have run first; otherwise supportedConvertPaths is
			// null and this throws. CreateConvertPath must also have run, or currentConvertPath is
			// null and Equals throws.
			for (i = 0; i < supportedConvertPaths.Length; i++) 
			{
				// The comparison is exact and case-sensitive, so the path must be built the same
				// way the table was.
				if (this.currentConvertPath.Equals (supportedConvertPaths[i])) 
				{
					// Update the convert path code
					SetConvertPathCode();
					return true;
				}
			}
			// The table is searched in full for every check, and the first equal entry wins.
			return false;
		}

		public string GetCurrentConvertPath()
		{
			return (this.currentConvertPath);
		}

		public SupportedConvertPathCode GetCurrentConvertPathCode()
		{
			return convertPathCode;
		}

		public void SetUseSmartRecompression(bool areAllClipsHaveSameVideoSubType)
		{
			// For debugging purpose
			if (!areAllClipsHaveSameVideoSubType)
			{
				System.Diagnostics.Trace.WriteLine("Not all clips have the same video stream type, basic render will be used.");
				return;
			}
			// This reads convertPathCode, so it has effect only after
			// IsCurrentConvertPathSupported has matched. Before that, the code is still
			// InvalidCode and the flag stays false.
			if (convertPathCode == SupportedConvertPathCode.AVI_NULL_MP4_MP4  || 
				convertPathCode == SupportedConvertPathCode.AVI_NULL_DIVX_AVI)
			{
				// Nothing shown sets the flag back to false, so once it is set it holds for the
				// life of this object.
				this.useSmartRecompression = true;
				System.Diagnostics.Trace.WriteLine("All clips have the same video stream type, smart recompression will be used.");
			}
			return;
		}

		public bool GetUseSmartRecompression()
		{
			return this.useSmartRecompression;
		}

	}
}

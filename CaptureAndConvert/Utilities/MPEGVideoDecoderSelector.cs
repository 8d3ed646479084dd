/*
 * Chooses which MPEG-2 video decoder filter the graph uses and then checks that filter's installed
 * file version. SelectDecoder keeps a preset Elecard AVC choice; otherwise it picks the native
 * decoder when installed and allowed, falls back to an Elecard build based on a file version, and
 * finally lets a registry value override the result. Validate then maps the chosen decoder to a
 * file name, expected version and message, joins the name to a directory and hands them to
 * DirectShowUtils.ValidateFilterVersion, so it should run after any selection or assignment
 * through VideoDecoderToUse. Logging goes through virtual helpers into Logger's shared writer.
 */
using System;
using System.IO;
using System.Text;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Utilities
{
	/// <summary>
	/// Selector class to perform this task
	/// 1. Select best MPEG Video Decoder
	/// 2. Validate it
	/// </summary>
	public class MPEGVideoDecoderSelector
	{
		bool isDisposed;
		
		/// <summary>
		/// The current choice: it starts as the native decoder, is replaced by SelectDecoder unless
		/// an Elecard AVC value is already set, and is replaced outright by the VideoDecoderToUse
		/// setter.
		/// </summary>
		MPEGVideoDecoder videoDecoder;
		
		DirectShowUtils pDShowUtil;

		int deinterlaceMode;
		int deinterlaceMode2;
		bool enableHardwareAcceleration;
		int formatVideoInfo;
		
		/// <summary>
		/// Initializes a new instance of the <see cref="MPEGVideoDecoderSelector"/> class.
		/// </summary>
		public MPEGVideoDecoderSelector()
		{
			isDisposed = false;
			
			videoDecoder =  MPEGVideoDecoder.MS_MPEG_NATIVE;
			
			// The DirectShowUtils singleton is cached once and used for file version lookups and
			// validation.
			pDShowUtil = DirectShowUtils.Instance();
		}
		
		public override string ToString()
		{
			String[] str = new String[3];
			return String.Format("{0}\r\n{1}\r\n{2}", str);
		}
		
		/// <summary>
		/// Selects MPEG video decoder to use from registry setting and/or OS support information and/or user system configuration. 
		/// </summary>
		public void SelectDecoder()
		{
			LnLog("SelectDecoder...");
			
			// The early return also skips the registry override below, so a preset AVC decoder can
			// never be replaced by the registry value.
			if (videoDecoder == MPEGVideoDecoder.Elecard_AVC_HD ||
			    videoDecoder == MPEGVideoDecoder.Elecard_AVC)
			{
				// For HD Preview and avchd capture, Elecard avc decoder is selected, so no need to read registry value for Mpeg Video Decoder. 
				Log("Elecard AVC Decoder is selected. No registry overwritten!");
				return;
			}
			
			// The native decoder needs to be installed and supported by the OS, and is then used
			// only for the NZ culture, the OBLETRA sources or Windows 7.
			if (DirectShowUtils.Instance().IsMicrosoftDTVDVDVideoDecoderInstalled() &&
			    DirectShowUtils.osDetector.SupportNativeMPEGVideoDecoder() &&
			    (DirectShowUtils.Instance().CVCultureInfo.IsCountryCode_NZ() || DirectShowUtils.appSrc == ApplicationSource.OBLETRA || DirectShowUtils.appSrc == ApplicationSource.CV247Cloud || DirectShowUtils.osDetector.IsWindows7))
				videoDecoder = MPEGVideoDecoder.MS_MPEG_NATIVE;
			else if (IsElecardMPEG2VideoDecoderHD())
			{
				// Fallback order: native decoder when allowed, otherwise the V4.1 HD build if its
				// file version marks it as HD, otherwise V3.4.
				videoDecoder =  MPEGVideoDecoder.Elecard_V41_HD;
			}
			else
				videoDecoder =  MPEGVideoDecoder.Elecard_V34;
			
			// Client can overwrite
			string decoder = RegistryEditor.Instance().ReadCVLibraryRegistry(Constants.REG_MPEG_VIDEO_DECODER);
			// A null value means no override. Both sides are trimmed and compared ignoring case,
			// so surrounding spaces or a different case still match, and an unrecognized value
			// keeps the earlier choice. The override is applied without the installation and OS
			// checks used above.
			if (decoder != null)
			{
				if (decoder.Trim().Equals(Constants.REG_V_ElecardMPEGVideoDecoder_V34.Trim(), StringComparison.OrdinalIgnoreCase))
					videoDecoder = MPEGVideoDecoder.Elecard_V34;
				else if (decoder.Trim().Equals(Constants.REG_V_ElecardMPEGVideoDecoder_SD_V41.Trim(), StringComparison.OrdinalIgnoreCase))
					videoDecoder = MPEGVideoDecoder.Elecard_V41_SD;
				else if (decoder.Trim().Equals(Constants.REG_V_ElecardMPEGVideoDecoder_HD_V41.Trim(), StringComparison.OrdinalIgnoreCase))
					videoDecoder =  MPEGVideoDecoder.Elecard_V41_HD;
				else if (decoder.Trim().Equals(Constants.REG_V_MSNativeMPEGVideoDecoder.Trim(), StringComparison.OrdinalIgnoreCase))
					videoDecoder =  MPEGVideoDecoder.MS_MPEG_NATIVE;
				else if (decoder.Trim().Equals(Constants.REG_V_Intel_MediaSDK_MPEGVideoDecoder.Trim(), StringComparison.OrdinalIgnoreCase))
					videoDecoder = MPEGVideoDecoder.IntelMediaSDKMPEG2;
			}
			Log("MPEG Video Decoder to use: " + videoDecoder);
			
			LogLn("SelectDecoder done.");
		}
		
		public void Validate()
		{
			LnLog("Validate...");
      
			// Every decoder except the native one is looked up in this directory; the native case
			// swaps in the system directory.
			string filterPath = DirectShowUtils.cvDirectShowPath;
			
			string filterName = null;
			string filterVersion = null;
			string installationAbsoluteNewestFilePath = null;
			
			// Decoders without a case here, including the Elecard AVC values that SelectDecoder
			// keeps, are reported through HandleRecorderException with E_FAIL.
			switch(videoDecoder)
			{
				case MPEGVideoDecoder.Elecard_V34:
					filterName = Constants.elecardMpegVideoDecoderV34FileName;
					filterVersion = Constants.ElecardMpegVideoDecoderVersion;
					// Despite its name, this variable holds a Messages text, not a path, and is
					// passed to ValidateFilterVersion as the message for a version mismatch.
					installationAbsoluteNewestFilePath = Messages.NotLatestElecardMpegVideoDecoderVersion;
					break;
					
				case MPEGVideoDecoder.Elecard_V41_SD:
					filterName = Constants.elecardMpegVideoDecoderV41SDFileName;
					filterVersion = Constants.ElecardMpegVideoDecoderSDVersion;
					installationAbsoluteNewestFilePath = Messages.NotLatestElecardMpegVideoDecoderVersion;
					break;
					
				case MPEGVideoDecoder.Elecard_V41_HD:
					filterName = Constants.elecardMpegVideoDecoderV41HDFileName;
					filterVersion = Constants.ElecardMpegVideoDecoderHDVersion;
					installationAbsoluteNewestFilePath = Messages.NotLatestElecardMpegVideoDecoderVersion;
					break;
					
				case MPEGVideoDecoder.MS_MPEG_NATIVE:
					// The trailing backslash does not change the Path.Combine result below.
					filterPath = System.Environment.SystemDirectory + @"\";
					filterName = Constants.microsoftDTVDVDVideoDecoderAXFileName;
					filterVersion = Constants.MSNativeMPEGVideoDecoderVersion;
					installationAbsoluteNewestFilePath = Messages.NotLatestMSNativeMpegVideoDecoderVersion;
					break;

				case MPEGVideoDecoder.IntelMediaSDKMPEG2:
					filterName = Constants.IntelMPEG2VideoAXFileName;
					filterVersion = Constants.IntelMediaSDKMPEGVideoDecoderVersion;
					installationAbsoluteNewestFilePath = Messages.NotLatestIntelMpegVideoDecoderVersion;
					break;
					
				case MPEGVideoDecoder.LAV_Video_Decoder:
					filterName = Constants.lavDecoderAXFileName;
					filterVersion = Constants.LAVVideoDecoderVersion;
					installationAbsoluteNewestFilePath = Messages.NotLatestLAVVideoDecoderVersion;
					break;
					
				default:
					DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected unsupported MPEG video decoder");
					break;
			}
			
			filterPath = Path.Combine (filterPath, filterName);
			Log("MPEG video decoder to look for: " + filterPath);

			string validationMessage = null;
			pDShowUtil.ValidateFilterVersion(filterPath, filterVersion, installationAbsoluteNewestFilePath, ref validationMessage);
			
			LogLn("Validate done.");
		}
		
		public bool IsMSDTVDVDDecoderInUse()
		{
			bool msDecoder = this.videoDecoder ==  MPEGVideoDecoder.MS_MPEG_NATIVE ? true : false;
			return msDecoder;
		}
		
		public bool IsElecardMPEG2DecoderInUse()
		{
			// True for V3.4 and V4.1 HD only; Elecard_V41_SD and the Elecard AVC values give
			// false.
			bool elecard = this.videoDecoder ==  MPEGVideoDecoder.Elecard_V34 ||
				this.videoDecoder ==  MPEGVideoDecoder.Elecard_V41_HD ? true : false;
			return elecard;
		}
		
		public bool IsElecardMPEG2DecoderInUse_V34()
		{
			bool elecard = this.videoDecoder ==  MPEGVideoDecoder.Elecard_V34 ? true : false;
			return elecard;
		}
		
		public bool IsElecardMPEG2DecoderInUse_V41HD()
		{
			bool elecard = this.videoDecoder ==  MPEGVideoDecoder.Elecard_V41_HD ? true : false;
			return elecard;
		}
		
		protected bool IsElecardMPEG2VideoDecoderHD()
		{
			LnLog("IsElecardMPEG2VideoDecoderHD...");
			
			bool isHD = false;
			string dllFileVersion;
			
			string filterName = Path.Combine (DirectShowUtils.cvDirectShowPath, Constants.elecardMpegVideoDecoderV41HDFileName);
			
			dllFileVersion = pDShowUtil.GetDllFileVersion(filterName);
			// Any version string starting with "3" counts as HD: a version beginning "3.0" gives
			// true, one beginning "2.5" gives false.
			if (dllFileVersion.StartsWith("3"))
				isHD = true;
			
			Log(string.Format("Elecard MPEG-2 Video Decoder version: {0}, is HD version: {1}", dllFileVersion, isHD.ToString()));
			return isHD;
		}
		#region utility functions
		/// <summary>
		/// These helpers are virtual so a subclass can redirect logging; by default they write to
		/// Logger's static writer, and LogInternal writes nothing while that writer is null.
		/// </summary>
		protected virtual void Log(string msg)
		{
			Logger.Log(msg);
		}
		protected virtual void LnLog(string msg)
		{
			Logger.LnLog(msg);
		}
		protected virtual void LogLn(string msg)
		{
			Logger.LogLn(msg);
		}
		#endregion
		#region properties
		public MPEGVideoDecoder VideoDecoderToUse
		{
			get { return videoDecoder; }
			// Each assignment is logged; a value set here is then kept by SelectDecoder only if it
			// is an Elecard AVC value.
			set {
				videoDecoder = value;
				Log("Set new video Decoder: " + value);
			}
		}

		/// <summary>
		/// Write-only settings: the fields are stored, but no getters or reads of them appear in
		/// this class.
		/// </summary>
		public int DeinterlaceMode
		{
			set { deinterlaceMode = value; }
		}
		public int DeinterlaceMode2
		{
			set { deinterlaceMode2 = value; }
		}
		public bool EnableHardwareAcceleration
		{
			set { enableHardwareAcceleration = value; }
		}
		public int FormatVideoInfo
		{
			set { formatVideoInfo = value; }
		}
		#endregion
		/// <summary>
		/// Only suppresses finalization; the cached DirectShowUtils instance and the chosen decoder
		/// are left as they are.
		/// </summary>
		public void Dispose()
		{
			GC.SuppressFinalize(this);
		}
	}
}

/*
 * Holds one set of H.264 encoder settings as plain fields, each exposed through a get/set
 * property. It also has helpers that turn numeric codes into name strings, and helpers that map
 * two enums onto those same codes. The constructor gives most fields a default. The fields
 * numberOfReferenceFrames, cbQquantOffset and crQquantOffset keep the runtime's zero. Dispose and
 * Destroy both suppress finalization and call the Dispose(bool) overload, but Dispose passes true
 * and Destroy passes false.
 */
using System;

namespace CaptureAndConvert.Utilities
{
	public partial class AVCEncodingSetting : IDisposable
	{
		/// <summary>
		/// Defaults give a peak bitrate of 3,000,000, twice the 1,500,000 average, and a buffer of
		/// 1,200,000, which is smaller than one second at the average rate. The rate control mode
		/// is 1, which GetEncoderRateControlModeDesc names "EMC_RCMode_VBR".
		/// </summary>
		public unsafe AVCEncodingSetting()
		{
			// No member in this class reads this flag after it is set here.
			isDisposed = false;

			// Starts as a null pointer, and no property exposes or replaces it.
			this.pModuleConfig = (IModuleConfig*)0;
			this.preset = 0;

			this.profile = 0; //Baseline
			this.level = 100;

			this.pictureCodingMode = 0;
			this.scan = 2;
			this.pulldown = 5;
			
			this.arMode = 0;
			this.aspectRatioAuto = 1;
			this.parWidth = 4;
			this.parHeight = 3;

			// RateControlPass 0 means a single pass, so the statistics file path can stay null for
			// the defaults.
			this.quality = 0;
			this.rateControlMode = 1;
			this.rateControlPass = 0;
			this.fullPathToEncodingStatisticsFile = null;

			this.bitrateAVG = 1500000;
			this.bitrateMAX = 3000000;
			this.bufferSize = 1200000;
			this.initialDelay = 67500;

			this.scdEnabled = 1;
			this.gopMinLength = 1;
			// Together with gopMinLength 1, this allows groups of pictures from 1 to 250 frames
			// long.
			this.gopMaxLength = 250;
			this.gopIDRFrequency = 1;
			this.maxBFrameCount = 0;
			this.adaptiveBFrame = 1;
			this.bFrameEncodingMode = 1;

			this.gopInfinite = 0;

			this.speedMode = 0; //H264 Normal Mode
			this.videoFormat = 5; //Undefined

			this.entropyMode = 0; //CAVLC
			this.transformMode = 1; //Transform 8x8 mode 
			this.deblockMode = 0; //Enable deblocking

			// Both fixed-rate flags start at 0, with their frame rates at 0.0.
			this.fixedOutputFPS = 0;
			this.outputFPS = 0.0;
			this.fixedInputFPS = 0;
			this.inputFPS = 0.0;
		}

		#region Helper routines
		/// <summary>
		/// Maps codes 0 to 3 to pass names; for example, 2 gives "EMC_Pass_Multi_Encode". Any other
		/// value returns an error message string instead of throwing, so callers must not treat the
		/// result as a valid name.
		/// </summary>
		public string GetRateControlPassDesc(Int32 rcPass)
		{
			switch (rcPass)
			{
				case 0:
					return ("EMC_Pass_Single");
				case 1:
					return ("EMC_Pass_Multi_Analyze");
				case 2:
					return ("EMC_Pass_Multi_Encode");
				case 3:
					return ("EMC_Pass_Multi_Analyze_Fast");
				default:
					return ("Unsupported Rate Control Pass value!");
			}
		}

		/// <summary>
		/// The codes follow the order GetEncoderPerformanceEnum produces, so passing
		/// H264EncoderPerformance.Optimal through that method and then this one yields
		/// "Perf_Optimal".
		/// </summary>
		public string GetEncoderPerformanceDesc(Int32 perf)
		{
			switch (perf)
			{
				case 0:
					return ("Perf_Custom");
				case 1:
					return ("Perf_Highest_Quality");
				case 2:
					return ("Perf_High_Quality");
				case 3:
					return ("Perf_Optimal");
				case 4:
					return ("Perf_Fast_Speed");
				case 5:
					return ("Perf_Fastest_Speed");
				default:
					return ("Unsupported encoder performance value!");
			}
		}

		/// <summary>
		/// Uses the same 0 to 3 numbering that GetEncoderRateControlModeEnum returns, so the two
		/// methods round-trip for each of the four enum members.
		/// </summary>
		public string GetEncoderRateControlModeDesc(Int32 rcMode)
		{
			switch (rcMode)
			{
				case 0:
					return ("EMC_RCMode_ConstQ");
				case 1:
					return ("EMC_RCMode_VBR");
				case 2:
					return ("EMC_RCMode_CBR");
				case 3:
					return ("EMC_RCMode_ABR");
				default:
					return ("Unsupported encoder rate control value!");
			}
		}

		/// <summary>
		/// Reverses the numbering used by GetEncoderPerformanceDesc. An unrecognised enum value is
		/// reported through HandleRecorderException with the COM failure code E_FAIL. If that call
		/// returns, the method falls back to 3, the Optimal code.
		/// </summary>
		public Int32 GetEncoderPerformanceEnum(H264EncoderPerformance perf)
		{
			switch (perf)
			{
				case H264EncoderPerformance.Custom:
					return (0);
				case H264EncoderPerformance.Highest_Quality:
					return (1);
				case H264EncoderPerformance.High_Quality:
					return (2);
				case H264EncoderPerformance.Optimal:
					return (3);
				case H264EncoderPerformance.Fast_Speed:
					return (4);
				case H264EncoderPerformance.Fastest_Speed:
					return (5);
				default:
					DirectShowUtils.HandleRecorderException(unchecked((int)0x80004005), "Unsupported encoder performance enumeration value!");
					return (3);
			}
		}

		/// <summary>
		/// An unknown enum value is reported the same way as in GetEncoderPerformanceEnum. If the
		/// report returns, the fallback is 2, the CBR code, not the constructor's default of 1.
		/// </summary>
		public Int32 GetEncoderRateControlModeEnum(H264EncoderRateControlMode rcMode)
		{
			switch (rcMode)
			{
				case H264EncoderRateControlMode.ConstQ:
					return (0);
				case H264EncoderRateControlMode.VBR:
					return (1);
				case H264EncoderRateControlMode.CBR:
					return (2);
				case H264EncoderRateControlMode.ABR:
					return (3);
				default:
					DirectShowUtils.HandleRecorderException(unchecked((int)0x80004005), "Unsupported encoder rate control enumeration value!");
					return (2);
			}
		}
		#endregion

		#region Destructors and Co.
		/// <summary>
		/// Passes true to the overload, then stops the finalizer so cleanup does not run a second
		/// time.
		/// </summary>
		public virtual void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion

		#region Properties
		/// <summary>
		/// Like the other properties in this region, the setter stores the value with no range
		/// check. Out-of-range codes are therefore accepted, and the Desc helpers answer them with
		/// their unsupported message.
		/// </summary>
		public int Preset
		{
			get
			{
				return this.preset;
			}
			set
			{
				this.preset = value;
			}
		}

		public int Profile
		{
			get
			{
				return this.profile;
			}
			set
			{
				this.profile = value;
			}
		}

		public int Level
		{
			get
			{
				return this.level;
			}
			set
			{
				this.level = value;
			}
		}

		public int PictureCodingMode
		{
			get
			{
				return this.pictureCodingMode;
			}
			set
			{
				this.pictureCodingMode = value;
			}
		}

		public int Scan
		{
			get
			{
				return this.scan;
			}
			set
			{
				this.scan = value;
			}
		}

		public int Pulldown
		{
			get
			{
				return this.pulldown;
			}
			set
			{
				this.pulldown = value;
			}
		}

		public int ARMode
		{
			get
			{
				return this.arMode;
			}
			set
			{
				this.arMode = value;
			}
		}

		/// <summary>
		/// This is the only 16-bit setting, so assigning an int to it needs an explicit cast.
		/// </summary>
		public Int16 AspectRatioAuto
		{
			get
			{
				return this.aspectRatioAuto;
			}
			set
			{
				this.aspectRatioAuto = value;
			}
		}

		public int ParWidth
		{
			get
			{
				return this.parWidth;
			}
			set
			{
				this.parWidth = value;
			}
		}

		public int ParHeight
		{
			get
			{
				return this.parHeight;
			}
			set
			{
				this.parHeight = value;
			}
		}

		public int Quality
		{
			get
			{
				return this.quality;
			}
			set
			{
				this.quality = value;
			}
		}

		/// <summary>
		/// The property name drops the "Mode" suffix that its backing field has. Its values use the
		/// codes of GetEncoderRateControlModeDesc.
		/// </summary>
		public int RateControl
		{
			get
			{
				return this.rateControlMode;
			}
			set
			{
				this.rateControlMode = value;
			}
		}

		public int RateControlPass
		{
			get
			{
				return this.rateControlPass;
			}
			set
			{
				this.rateControlPass = value;
			}
		}

		/// <summary>
		/// Defaults to null. The getter returns whatever was stored, including null or an empty
		/// string.
		/// </summary>
		public string FullPathToEncodingStatisticsFile
		{
			get
			{
				return this.fullPathToEncodingStatisticsFile;
			}
			set
			{
				this.fullPathToEncodingStatisticsFile = value;
			}
		}

		public int BitrateAVG
		{
			get
			{
				return this.bitrateAVG;
			}
			set
			{
				this.bitrateAVG = value;
			}
		}

		public int BitrateMAX
		{
			get
			{
				return this.bitrateMAX;
			}
			set
			{
				this.bitrateMAX = value;
			}
		}

		public int BufferSize
		{
			get
			{
				return this.bufferSize;
			}
			set
			{
				this.bufferSize = value;
			}
		}

		public int InitialDelay
		{
			get
			{
				return this.initialDelay;
			}
			set
			{
				this.initialDelay = value;
			}
		}

		public int GOPIDRFrequency
		{
			get
			{
				return this.gopIDRFrequency;
			}
			set
			{
				this.gopIDRFrequency = value;
			}
		}

		public int GOPMinLength
		{
			get
			{
				return this.gopMinLength;
			}
			set
			{
				this.gopMinLength = value;
			}
		}

		public int GOPMaxLength
		{
			get
			{
				return this.gopMaxLength;
			}
			set
			{
				this.gopMaxLength = value;
			}
		}

		public int MaxBFrameCount
		{
			get
			{
				return this.maxBFrameCount;
			}
			set
			{
				this.maxBFrameCount = value;
			}
		}

		public int SCDEnabled
		{
			get
			{
				return this.scdEnabled;
			}
			set
			{
				this.scdEnabled = value;
			}
		}

		public int AdaptiveBFrame
		{
			get
			{
				return this.adaptiveBFrame;
			}
			set
			{
				this.adaptiveBFrame = value;
			}
		}

		public int BFrameEncodingMode
		{
			get
			{
				return this.bFrameEncodingMode;
			}
			set
			{
				this.bFrameEncodingMode = value;
			}
		}

		public int GOPInfinite
		{
			get
			{
				return this.gopInfinite;
			}
			set
			{
				this.gopInfinite = value;
			}
		}

		public int SpeedMode
		{
			get
			{
				return this.speedMode;
			}
			set
			{
				this.speedMode = value;
			}
		}

		public int VideoFormat
		{
			get
			{
				return this.videoFormat;
			}
			set
			{
				this.videoFormat = value;
			}
		}

		public Int32 EntropyMode
		{
			get
			{
				return this.entropyMode;
			}
			set
			{
				this.entropyMode = value;
			}
		}

		public Int32 TransformMode
		{
			get
			{
				return this.transformMode;
			}
			set
			{
				this.transformMode = value;
			}
		}

		public Int32 DeblockMode
		{
			get
			{
				return this.deblockMode;
			}
			set
			{
				this.deblockMode = value;
			}
		}

		/// <summary>
		/// The constructor does not assign this field or either chroma offset below, so all three
		/// read 0 until they are set.
		/// </summary>
		public Int32 NumberOfReferenceFrames
		{
			get
			{
				return this.numberOfReferenceFrames;
			}
			set
			{
				this.numberOfReferenceFrames = value;
			}
		}

		public Int32 CbQquantOffset
		{
			get
			{
				return this.cbQquantOffset;
			}
			set
			{
				this.cbQquantOffset = value;
			}
		}

		public Int32 CrQquantOffset
		{
			get
			{
				return this.crQquantOffset;
			}
			set
			{
				this.crQquantOffset = value;
			}
		}

		public Int32 FixedOutputFPS
		{
			get
			{
				return this.fixedOutputFPS;
			}
			set
			{
				this.fixedOutputFPS = value;
			}
		}

		public Double OutputFPS
		{
			get
			{
				return this.outputFPS;
			}
			set
			{
				this.outputFPS = value;
			}
		}

		public Int32 FixedInputFPS
		{
			get
			{
				return this.fixedInputFPS;
			}
			set
			{
				this.fixedInputFPS = value;
			}
		}

		public Double InputFPS
		{
			get
			{
				return this.inputFPS;
			}
			set
			{
				this.inputFPS = value;
			}
		}
		#endregion

		#region Member Variables
		/// <summary>
		/// Equals the 38 properties in the Properties region. The value is fixed, so adding or
		/// removing a property means editing it by hand.
		/// </summary>
		public const Int32 propertyCount = 38;

		private bool isDisposed;
		private unsafe IModuleConfig* pModuleConfig;
		private int preset;
		private int profile;
		private int level;
		private int pictureCodingMode;
		private int scan;
		private int pulldown;
		private int arMode;
		private Int16 aspectRatioAuto;
		private int parWidth;
		private int parHeight;
		private int quality;
		private int rateControlMode;
		private int rateControlPass;
		private string fullPathToEncodingStatisticsFile;
		private int bitrateAVG;
		private int bitrateMAX;
		private int bufferSize;
		private int initialDelay;
		private int scdEnabled;
		private int gopMinLength;
		private int gopMaxLength;
		private int gopIDRFrequency;
		private int maxBFrameCount;
		private int adaptiveBFrame;
		private int bFrameEncodingMode;
		private int gopInfinite;
		private int speedMode;
		private int videoFormat;
		private Int32 entropyMode;
		private Int32 transformMode;
		private Int32 deblockMode;
		private Int32 numberOfReferenceFrames;
		private Int32 cbQquantOffset;
		private Int32 crQquantOffset;
		private Int32 fixedOutputFPS;
		private Double outputFPS;
		private Int32 fixedInputFPS;
		private Double inputFPS;
		#endregion

		#region Mojo
		/// <summary>
		/// Suppresses finalization first, then calls the overload with false. Dispose does the same
		/// two steps in the reverse order and passes true.
		/// </summary>
		public void Destroy() {
			GC.SuppressFinalize(this);
			this.Dispose(false);
			return;
		}
		#endregion
	}
}

/*
 * Converts MP4, MOV and M4V sources into AVC output on top of ToAVCConvertGraph. Before the graph
 * is built, ValidateConvertGraphFilters checks that the required filter files exist. It always
 * checks the MP4 demultiplexer in filterFileNames, then checks either the stock Windows decoders,
 * when the OS supports native MP4 video decoding, or the demultiplexer and decoders in
 * filterFileNames2. BuildFilterGraph takes the smart-recompress path or the plain path depending
 * on smartRecompress, which both constructors set to false. Dispose runs the base cleanup once and
 * marks the graph Disposed.
 */
using System;
using System.IO;
using System.Windows.Forms;
using CaptureAndConvert.Utilities;
using DirectShowLib;

namespace CaptureAndConvert.Graphs
{
	public partial class AVC2AVCConvertGraph : ToAVCConvertGraph
	{
		public static string[]		stockFilterFileNames = new string[]
		{
			Constants.microsoftDTVDVDVideoDecoderAXFileName,
			Constants.microsoftDTVDVDAudioDecoderAXFileName
		};

		/// <summary>
		/// On Windows Server 2016 only the stock video decoder is checked, and the audio decoder
		/// listed in stockFilterFileNames is not.
		/// </summary>
		public static string[]		stockFilterFileNames_Server2016 = new string[]
		{
			Constants.microsoftDTVDVDVideoDecoderAXFileName
		};

		public static string[] filterFileNames =
		{
			Constants.gdclMP4DemuxAxFileName
		};

		public static string[] filterFileNames2 = new string[]
		{
			Constants.elecardMP4DemultiplexerAXFileName,
			Constants.elecardAVCDecoderHDAXFileName,
			Constants.elecardAACDecoderAXFileName
		};

		private bool smartRecompress;
		private bool isDisposed;

		#region Constructors

		/// <summary>
		/// Any exception during setup disposes the partly built graph before the exception leaves
		/// the constructor.
		/// </summary>
		public AVC2AVCConvertGraph( long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath ) : 
			base( splitPoints, enabledSegments, sourceFilename, targetPath )
		{
			try
			{
				smartRecompress = false;
				isDisposed = false;
				pDShowFactory.VideoDecoderSelector.VideoDecoderToUse = MPEGVideoDecoder.MS_MPEG_NATIVE;
			}
			catch (Exception ex)
			{
				this.Dispose();
				throw ex;
			}
		}

		public AVC2AVCConvertGraph() : base()
		{
			try
			{
				smartRecompress = false;
				isDisposed = false;
			}
			catch (Exception ex)
			{
				this.Dispose();
				throw ex;
			}
		}

		#endregion

		#region Overrides of ConvertGraph

		public override void ValidateConvertGraphFilters()
		{
			LnLog("AVC2AVCConvertGraph::ValidateConvertGraphFilters...");

			// Runs the base checks first, then adds this graph's own files.
			base.ValidateConvertGraphFilters();

			for (int i = 0; i < filterFileNames.Length; i++)
			{
				String axPath = Path.Combine(DirectShowUtils.cvDirectShowPath, filterFileNames[i]);
				LnLog(String.Format("Checking '{0}'...", axPath));
				if (!File.Exists( axPath ))
					DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath);
			}

			if (DirectShowUtils.osDetector.SupportNativeMP4VideoDecoder())
			{
				if (DirectShowUtils.osDetector.IsWindowsServer2016)
				{
					for (int i = 0; i < stockFilterFileNames_Server2016.Length; i++)
					{
						// The stock path is joined by plain concatenation, so it must already end
						// with a directory separator.
						String axPath = DirectShowUtils.stockDirectShowPath + stockFilterFileNames_Server2016[i];
						LnLog(String.Format("Checking '{0}'...", axPath));
						if (!File.Exists( axPath ))
							DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath);
					}
				}
				else
				{
					for (int i = 0; i < stockFilterFileNames.Length; i++)
					{
						String axPath = DirectShowUtils.stockDirectShowPath + stockFilterFileNames[i];
						LnLog(String.Format("Checking '{0}'...", axPath));
						if (!File.Exists( axPath ))
							DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath);
					}
				}
			}
			else
			{
				for(int i = 0; i < filterFileNames2.Length; i ++)
				{
					String axPath = Path.Combine(DirectShowUtils.cvDirectShowPath, filterFileNames2[i]);
					LnLog(String.Format( "Checking '{0}'...", axPath ));
					if (!File.Exists( axPath ))
						DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath );
				}
			}

			LogLn("AVC2AVCConvertGraph::ValidateConvertGraphFilters done.");
		}

		public static String[] GetSupportedExtensions()
		{
			string[] mp4Directories = new string[3];
			mp4Directories[0] = Constants.FILE_EXTENSION_MP4;
			mp4Directories[1] = Constants.FILE_EXTENSION_MOV;
			mp4Directories[2] = Constants.FILE_EXTENSION_M4V;
			return mp4Directories;
		}

		protected override void BuildFilterGraph()
		{
			LnLog("BuildFilterGraph...");
			
			// Only the first source file is passed to the smart-recompress build.
			if (smartRecompress)
			{
				BuildSmartRecompressAVC2AVCGraph(sourceFilename[0]);
			}
			else
			{
				BuildAVC2AVCGraph();

				// When a stop is requested during the build, the method returns without logging
				// completion.
				if (isStopping)
					return;
			}

			LogLn("BuildFilterGraph done.");
		}

		protected override void GetEncoderPerformance()
		{
			int firstBit = 0;
			// An audio-only source gets Fast_Speed, for example audioStreamIndex 0 with
			// videoStreamIndex -1, and any source with video uses the base choice.
			if ( audioStreamIndex > -1 && videoStreamIndex == -1 )
				firstBit = 1;
			if ( firstBit != 0 )
				avcEncoderPerformance = H264EncoderPerformance.Fast_Speed;
			else
				base.GetEncoderPerformance();
		}

		protected override void TryConnectElecardVideoScalerToVideoEncoder()
		{
			pDShowFactory.TryConnectElecardVideoScalerToVideoEncoder(false);
		}

		protected override void Dispose( bool disposing )
		{
			LnLog("AVC2AVCConvertGraph::Dispose...");

			// The base cleanup runs only on the first call, while the Disposed state and the log
			// lines are set on every call.
			if(!isDisposed)
			{
				try
				{
				}
				finally
				{
					base.Dispose( disposing ); // Call base class implementation.
				}
			}

			isDisposed = true;

			graphState = GraphState.Disposed;

			LogLn("AVC2AVCConvertGraph::Dispose done.");
		}

		#endregion
	}
}

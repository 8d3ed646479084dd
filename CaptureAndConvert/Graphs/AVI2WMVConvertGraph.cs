/*
 * Converts AVI sources to WMV and serves as the base for the AVC-to-WMV graph. The split-point
 * constructor turns on multiple passes, records divx6 as the decoder and sets the .wmv target
 * extension. Run walks the segments defined by splitPoints and createChapters. Each enabled,
 * non-empty segment gets its own target file and is transcoded once, then again when multiple
 * passes are on and a preprocess-complete flag was raised, and is then indexed with ASFIndexer. A
 * requested stop ends the loop in the Aborting state, and failures go to OnFailure.
 */
using System;
using System.Windows.Forms;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	public partial class AVI2WMVConvertGraph : ConvertGraph
	{
		public static string[]	stockFilterFileNames = new string[]
		{
			Constants.dShowRuntimeFileName,
			Constants.ASFSupportFileName,
			Constants.mp3DecoderAXFileName
		};
		public static string[]	stockFilterFileNames2 = new string[]
		{
			Constants.dShowRuntimeFileName,
			Constants.ASFSupportFileName,
			Constants.mp3DMODecoderAXFileName
		};

		#region Private Data Members

		private bool				isDisposed			= false;

		#endregion

		#region Constructors

		public override void ValidateConvertGraphFilters()
		{
		    LnLog("AVI2WMVConvertGraph::ValidateConvertGraphFilters...");
		    ValidateFilterFiles(null, null);
		    LogLn("AVI2WMVConvertGraph::ValidateConvertGraphFilters done.");
		}

		public AVI2WMVConvertGraph( bool useFrames, long[] splitPoints, bool[] enabledSegments,
			string sourceFilename, string targetPath ) : base( splitPoints, enabledSegments, sourceFilename, targetPath)
		{
			try
			{
				multiplePass = true;
				videoDecoderInUse = VideoDecoder.divx6;
				isPreProcessCompleted = false;
				targetFileExtension = Constants.FILE_EXTENSION_WMV;
			}
			catch (Exception ex)
			{
				this.Dispose();
				throw ex;
			}
		}

		public AVI2WMVConvertGraph() : base()
		{
		}

		#endregion

		#region Data Members

		protected double				segmentTotalConversionProgress	= 0.0;

		protected unsafe IWMProfile3*	pWMProfile3						= null;

		protected bool multiplePass;
		protected VideoDecoder			videoDecoderInUse;
		protected bool isPreProcessCompleted;

		protected unsafe WMBufferPassCallbackImp*	pWMBufferPassCall;

		#endregion

		#region Public Properties

		public bool IsPreProcessCompleted
		{
			get { return isPreProcessCompleted; }
		}

		#endregion

		#region Overrides of ConvertGraph
		
		protected override void Run( object runThreadEvent )
		{
			try
			{
				LnLog("AVI2WMVConvertGraph::Run...");

				base.Run( runThreadEvent );

				// set this to default to the duration
				long currentEndTime = durationMediaTime;
				// For example, splitPoints {100, 250} with a duration of 400 give the segments
				// 0–100, 100–250 and 250–400.
				if (splitPoints != null && splitPoints.Length > 0)
					// set this to default to the first segment end time
					currentEndTime = splitPoints[0];

				long currentStartTime = 0;

				for ( int i = 0; i < createChapters.Length; i++ )
				{
					// A segment is skipped when its chapter is disabled or its start equals its
					// end, but the times still advance below.
					if (createChapters[i] && currentStartTime != currentEndTime)
					{
						Log( String.Format( "{0}: Start Time: {1}, End Time: {2}.", i.ToString(), currentStartTime, currentEndTime ) );

						String targetFilename = GetTargetFilename(i + 1);

						SetOutputVideoFile( targetFilename );
						SetSubtitleSRTOutputFile( targetFilename );

						// Cleared before each first pass, so only a flag raised while this segment
						// transcodes can start the second pass.
						isPreProcessCompleted = false;
						Transcode( currentStartTime, currentEndTime, 1.0f );

						if ( isPreProcessCompleted && multiplePass )
						{
							Log("EC_PREPROCESS_COMPLETE is received, starts 2nd-pass run...");
							Transcode( currentStartTime, currentEndTime, 1.0f );
						}

						// Each output file is indexed right after it is written, before the stop
						// check.
						ASFIndexer indexer = new ASFIndexer( targetFilename );
						indexer.ConfigureIndex();
						indexer.StartIndex();
						indexer.Dispose();

						if (isStopping)
						{
							graphState = GraphState.Aborting;
							break;
						}
					}

					// redefine current segment times for next iteration
					currentStartTime = currentEndTime;
					// Past the last split point, the segment runs to the end of the media.
					if (splitPoints == null || i + 1 >= splitPoints.Length)
						currentEndTime = durationMediaTime;
					else
						currentEndTime = splitPoints[i+1];
				}

				base.RunEnd( true );
			}
			catch (Exception ex )
			{
				OnFailure( ex );
			}
			finally
			{
				Log( String.Format( "Transcoding state: {0}", Enum.GetName(typeof( GraphState ), graphState) ) );
				LogLn("AVI2WMVConvertGraph::Run done.");
			}
		}

		protected virtual void ConfigAsfWriter(String wmProfilePath)
		{
			LnLog("ConfigAsfWriter...");

			// Each application source gets its own writer setup, and a source not listed here
			// leaves the writer unconfigured and only logs.
			if (DirectShowUtils.appSrc == ApplicationSource.CVOnline)
				ConfigAsfWriterForCVOnline(wmProfilePath);
			else if (DirectShowUtils.appSrc == ApplicationSource.ALROTIA
				|| DirectShowUtils.appSrc == ApplicationSource.CV247Manager
				|| DirectShowUtils.appSrc == ApplicationSource.CV247ManagerStandAlone
				|| DirectShowUtils.appSrc == ApplicationSource.CVMediaStore)
				ConfigAsfWriterForCVLibrary(wmProfilePath);
			else if (DirectShowUtils.appSrc == ApplicationSource.CVPlayer)
				ConfigAsfWriterForPlayer(wmProfilePath);
			LogLn("ConfigAsfWriter done.");
		}

		protected virtual void AddFilters()
		{
			pDShowFactory.AddAsyncFileSource(this.sourceFilename[0]);
			pDShowFactory.AddAVISplitter();

            // The writer targets the first segment's file name, and Run switches the output file
            // for each segment.
            String targetFilename = GetTargetFilename( 1 );
			pDShowFactory.AddASFFileWriter(targetFilename);
		}

		/// <summary>
		/// Returns one seeking interface by default, while the AVC-to-WMV graph returns a count
		/// based on stream content.
		/// </summary>
		protected virtual int GetNumberOfSeekingInterfaces()
		{
			return 1;
		}

		#endregion
	}
}

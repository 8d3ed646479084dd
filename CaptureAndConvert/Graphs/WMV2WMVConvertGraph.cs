/*
 * Converts one Windows Media file into another by reusing the AVI2WMVConvertGraph flow and
 * changing how the streams are connected. ConnectFilters picks the path from streamContent: video
 * alone, or video plus an audio branch that runs from the source through the audio decoder to the
 * ASF file writer. GetNumberOfSeekingInterfaces reports a count for each kind of content.
 */
using System;
using DirectShowLib;
using System.Runtime.InteropServices;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
   public partial class WMV2WMVConvertGraph : AVI2WMVConvertGraph
   {
      public static string[] stockFilterFileNames = new string[] { 
         Constants.dShowRuntimeFileName   
      };

      public static string[] NeededFilterNames = new string[] { 
         Constants.asfFileReader,      
         Constants.wmaCodecDmoName,
         Constants.wmvVideoDecoder,
         Constants.asfFileWriter,
         Constants.sampleGrabber           
      };

      public static Guid[] NeededFilterCategories = new Guid[] { 
         FilterCategories.CLSID_AVInputDeviceCategory,
         FilterCategories.CLSID_LegacyAmFilterCategory,           
      };      

      bool isDisposed = false;

      /// <summary>
      /// Passes false ahead of the usual split point, chapter, source and target arguments to the
      /// base constructor.
      /// </summary>
      public WMV2WMVConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath) :
         base(false, splitPoints, enabledSegments, sourceFilename, targetPath)
      { }

      public WMV2WMVConvertGraph() : base()
      { }            

      protected override void ConnectFilters()
      {
         switch (streamContent)
         {
            // Audio-only content connects nothing here.
            case StreamContent.Audio:
               break;
            case StreamContent.Video:
               ConnectVideoStream();              
               break;
            // Any content other than Audio or Video lands here, including AudioVideo; anything
            // besides AudioVideo is only logged and then handled the same way.
            default:
               if (streamContent != StreamContent.AudioVideo)
               {
                  Log("Never gonna happen!");
               }
               // Both stream indexes must be known (not -1) before video and audio are connected;
               // otherwise E_FAIL is reported through HandleRecorderException.
               if ((videoStreamIndex != -1) && (audioStreamIndex != -1))
               {
                  ConnectVideoStream();
                  pDShowFactory.TryConnectWMVSourceToAudioDecoder();                  
                  pDShowFactory.TryConnectAudioDecoderToASFFileWriter(false);
               }
               else
               {
                  HandleRecorderException(unchecked((int)0x80004005), "Wrong video/audio stream index detected!");
               }
               break;
         }         
      }

      /// <summary>
      /// Video gives 1, AudioVideo gives 2 and anything else gives 0.
      /// </summary>
      protected override int GetNumberOfSeekingInterfaces()
      {
         switch (streamContent)
         {
            case StreamContent.Video:
               return 1;               
            case StreamContent.AudioVideo:
               return 2;
            default:
               return 0;
         }
      }
            
      /// <summary>
      /// Called by Dispose...
      /// </summary>
      /// <param name="disposing"></param>
      protected override void Dispose(bool disposing)
      {
         LnLog("WMV2WMVConvertGraph::Dispose...");
         if (!this.isDisposed)
         {
            try
            {
            }
            finally
            {
               base.Dispose(disposing);
            }
         }
         this.isDisposed = true;
         graphState = GraphState.Disposed;
         LogLn("WMV2WMVConvertGraph::Dispose done.");
      }
   }
}

/*
 * Connects a WMV source's decoded video to the encoder of the ToAVCConvertGraph flow.
 * BuildFilterGraph only calls ConnectFilters. ConnectVideoStreamFilters first runs the decoded
 * video into a temporary null renderer so DetectInputVideoProperties can read the input format,
 * then removes that renderer and connects the decoder to the encoder. GetNumberOfSeekingInterfaces
 * gives a count based on which streams are present.
 */
using System;
using DirectShowLib;
using System.Runtime.InteropServices;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
   public partial class WMV2AVCConvertGraph : ToAVCConvertGraph
   {
      public static string[] filterFileNames = new string[] { 
         Constants.wmvSourceAXFileName,      
         Constants.wmvEncMediaObjectAXFileName
      };

      public static string[] NeededFilterNames = new string[] { 
         Constants.asfFileReader,      
         Constants.wmaEncMediaObjectName,
         Constants.wmvEncMediaObjectName          
      };

      public static Guid[] NeededFilterCategories = new Guid[] { 
         FilterCategories.CLSID_AVInputDeviceCategory,      
         FilterCategories.CLSID_AVCompressorCategory,      
      };      

      bool isDisposed = false;

      /// <summary>
      /// The try block only resets isDisposed; if it throws, the object is disposed before the
      /// exception is passed on.
      /// </summary>
      public WMV2AVCConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
         : base(splitPoints, enabledSegments, sourceFilename, targetPath)
      {
         try
         {
            this.isDisposed = false;
         }
         catch
         {
            Dispose();
            throw;
         }
      }

      public WMV2AVCConvertGraph()
         : base()
      {
         try
         {
            this.isDisposed = false;
         }
         catch
         {
            Dispose();
            throw;
         }
      }
    
      protected override void BuildFilterGraph()
      {
         LnLog("BuildFilterGraph...");
         ConnectFilters();
         LogLn("BuildFilterGraph done.");
      }
           
      protected virtual void ConnectVideoStreamFilters()
      {                  
         pDShowFactory.TryConnectWMVSourceToVideoDecoder();
         // The null renderer exists only to give the decoder's output a connection while the input
         // properties are read; it is removed before the encoder is connected.
         pDShowFactory.AddNullRenderer1();
         pDShowFactory.TryConnectVideoDecoderToNULLRenderer1(false);        

         DetectInputVideoProperties();
         // A zero AvgTimePerFrame is treated as an unknown frame rate and turns on
         // setAVCTimePerSec.
         if (srcVideoProperty.AvgTimePerFrame == 0)
         {
            setAVCTimePerSec = true; // If unknown, must set time
         }

         pDShowFactory.TryRemoveAndReleaseNullRenderer1();
         ConnectVideoDecoderToVideoEncoder();
      }

      protected virtual int GetNumberOfSeekingInterfaces()
      {
         // Video gives 1 and AudioVideo gives 2; Audio and any other content give 0.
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
         LnLog("WMV2AVCConvertGraph::Dispose...");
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
         LogLn("WMV2AVCConvertGraph::Dispose done.");
      }
    }
}

/*
 * Describes a WMV-to-AVI conversion graph: the filter files it needs, the filter names and
 * categories it looks for, and the AVI target extension. ValidateConvertGraphFilters passes both
 * file lists to ValidateFilterFiles. InitFilters sets up the multiplexer through InitMux and logs
 * DivX advice. Dispose runs the base cleanup only once.
 */
using System;
using System.Runtime.InteropServices;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
   public partial class WMV2AVIConvertGraph : ConvertGraph
   {
      #region Private data members
      bool isDisposed = false;
      /// <summary>
      /// Only the comparisons with 6 read this; at 6 or above, InitFilters and InitDivx log a
      /// profile warning.
      /// </summary>
      int divxVersion = 0;
      protected int interleavingMode;
      protected int masterStream;
      #endregion
      
      public static string[] stockFilterFileNames = new string[] { 
         Constants.dShowRuntimeFileName   
      };
      /// <summary>
      /// ValidateFilterFiles checks this list together with stockFilterFileNames in one call.
      /// </summary>
      public static string[] filterFileNames = new string[] { 
         Constants.wmvSourceAXFileName,
         Constants.asfDemuxAXFileName,
         Constants.aviMuxAXFileName   
      };

      public static string[] NeededFilterNames = new string[] { 
         Constants.asfFileReader,
         Constants.asfDemuxName,
         Constants.aviMuxer
      };

      public static Guid[] NeededFilterCategories = new Guid[] { 
         FilterCategories.CLSID_AVSplitterCategory,      
         FilterCategories.CLSID_AVMultiplexerCategory,      
      };      
            

      public override void ValidateConvertGraphFilters()
      {
          LnLog("WMV2AVIConvertGraph::ValidateConvertGraphFilters...");
          ValidateFilterFiles(filterFileNames, stockFilterFileNames);
          LogLn("WMV2AVIConvertGraph::ValidateConvertGraphFilters done.");
      }

      /// <summary>
      /// Sets the interleaving mode, the master stream and the AVI extension; on failure the object
      /// is disposed and the exception rethrown.
      /// </summary>
      public WMV2AVIConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
         : base(splitPoints, enabledSegments, sourceFilename, targetPath)
      {
         try
         {
            this.divxVersion = 0;
            this.interleavingMode = 2;
            this.masterStream = 1;
            this.targetFileExtension = Constants.FILE_EXTENSION_AVI;
         }
         catch
         {
            Dispose();
            throw;
         }
      }

      public WMV2AVIConvertGraph()
         : base()
      {}

      protected virtual void InitFilters()
      {         
         // The multiplexer is initialised first; the DivX check that follows only logs and changes
         // no settings.
         InitMux();        

         if (this.divxVersion >= 6)
         {
            Log("The DivX 6.0 codec is being used on a WMV file. DivX 6.0 should be set to the high-def profile.");
         }
      }

      protected void InitDivx()
      {

         if (this.divxVersion >= 6)
         {
            Log("The DivX 6.0 codec is being used on a WMV file. DivX 6.0 should be set to the high-def profile.");
         }
      }
      
      /// <summary>
      /// Called by Dispose...
      /// </summary>
      /// <param name="disposing"></param>
      protected override void Dispose(bool disposing)
      {
         LnLog("WMV2AVIConvertGraph::Dispose...");
         // Only the first call reaches base.Dispose; isDisposed and graphState are set on every
         // call.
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
         LogLn("WMV2AVIConvertGraph::Dispose done.");
      }
    }
}

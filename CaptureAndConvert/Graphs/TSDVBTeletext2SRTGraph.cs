/*
 * Builds a graph that reads one transport stream file, demultiplexes it and writes the teletext
 * decoder's output to a file with the SRT extension. ValidateConvertGraphFilters checks that the
 * runtime file and both filter .ax files exist before the graph is used. AddFilters then uses the
 * shared pDShowFactory to insert the file source, the demultiplexer, the index and the teletext
 * decoder, and records the output name in outputFileNames. Dispose runs the base cleanup once and
 * marks the graph disposed.
 */
using System;
using System.IO;
using DirectShowLib;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
   public class TSDVBTeletext2SRTGraph : ConvertGraph
   {
      /// <summary>
      /// Stock files are found by joining stockDirectShowPath and the file name as plain strings,
      /// so that path must end with a separator.
      /// </summary>
      public static string[] stockFilterFileNames = new string[] {
         Constants.dShowRuntimeFileName   
      };
      public static string[] filterFileNames = new string[] { 
            Constants.elecardMPEGDemultiplexerAXFileName,
            Constants.CVDVBTTeletextDecoderAXFileName   
      };

      bool isDisposed = false;

      /// <summary>
      /// Passes no split points and a single chapter flag, so the whole source is one segment; that
      /// flag keeps its default of false here.
      /// </summary>
      public TSDVBTeletext2SRTGraph(string sourceFilename, string targetPath)
         : base(new long[0], new bool[1], sourceFilename, targetPath)
      {
         this.targetFileExtension = Constants.FILE_EXTENSION_SRT;
      }

      public TSDVBTeletext2SRTGraph()
         : base()
      {
      }

      public override void ValidateConvertGraphFilters()
      {
         LnLog("TSDVBTeletext2SRTGraph::ValidateConvertGraphFilters...");
         foreach (string fileName in stockFilterFileNames)
         {
            string fname = fileName;
            LnLog(String.Format("Checking '{0}'...",fname));
            
            fname = DirectShowUtils.stockDirectShowPath + fname;
            if (!File.Exists(fname))
            {
               DirectShowUtils.HandleMissingComponentException(unchecked((int)0x80004005), // (E_FAIL)
                  "Could not find .ax file!", fname);
            }
         }
         foreach (string fileName in filterFileNames)
         {         
            string fname = fileName;
            LnLog(String.Format("Checking '{0}'...", fname)); 
            fname = Path.Combine(DirectShowUtils.cvDirectShowPath,fname);
            
            if (!File.Exists(fname))
            {
               DirectShowUtils.HandleMissingComponentException(unchecked((int)0x80004005), // (E_FAIL)
                  "Could not find .ax file!", fname);
            }                    
         }
         // This runs after both file checks, so a missing .ax file is reported before the
         // demultiplexer itself is validated.
         pDShowFactory.DShowUtility.ValidateElecardMpegDemultiplexer();
         LogLn("TSDVBTeletext2SRTGraph::ValidateConvertGraphFilters done.");        
      }

      protected virtual void AddFilters()
      {
         // The index file is loaded only after the source and demultiplexer are in the graph, and
         // the decoder takes the output path when it is added, so that path must be built first.
         pDShowFactory.AddAsyncFileSource(sourceFilename[0]);
         pDShowFactory.AddElecardMPEGDemux();
         pDShowFactory.LoadIndexFile(true, this.splitPoints, sourceFilename[0]);

         // targetPath is a prefix, not combined with Path.Combine: with an extension of ".srt",
         // "D:\subs\" + "news" + ".srt" gives "D:\subs\news.srt".
         string outFilename = targetPath + targetBasename + targetFileExtension;
         Log(String.Format("Setting output file [{0}].", outFilename));
         this.outputFileNames.Add(outFilename);
         pDShowFactory.AddCVDVBTeletextDecoder(outFilename);
      }

      
      
      /// <summary>
      /// Called by Dispose...
      /// </summary>
      /// <param name="disposing"></param>
      protected override void Dispose(bool disposing)
      {
         LnLog("TSDVBTeletext2SRTGraph::Dispose...");
         // Only the first call reaches base.Dispose; later calls only repeat the flag and state
         // updates below.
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
         LogLn("TSDVBTeletext2SRTGraph::Dispose done.");
      }
     
   }
}

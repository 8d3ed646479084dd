/*
 * Indexes a transport stream file. Build adds and configures the demultiplexer, adds a file source
 * and connects the two. Start hands the work to a background thread of below-normal priority that
 * runs Run. While that runs, FoundIndexFile waits for the index file next to the source and
 * watches it grow, and exitIndex ends both of its waits early. Dispose resets progress, exitIndex
 * and isIndexDone, and GetOutputIndexFile builds the index path under indexPath.
 */
using System;
using System.IO;
using DirectShowLib;
using System.Threading;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
   public partial class TSIndexer : ConvertGraph
   {
      protected float progress;
      /// <summary>
      /// FoundIndexFile checks this between sleeps; setting it ends both of its waits.
      /// </summary>
      protected bool exitIndex;
      /// <summary>
      /// GetOutputIndexFile joins this with the file name as plain strings, so it must end with a
      /// separator; the constructor appends one.
      /// </summary>
      protected string indexPath;

      public static string[] stockFilterFileNames = new string[] {
         Constants.dShowRuntimeFileName   
      };
      public static string[] filterFileNames = new string[] { 
         Constants.elecardMPEGDemultiplexerAXFileName   
      };

      bool isDisposed = false;

      /// <summary>
      /// Takes one source file with no split points and one disabled chapter flag; if setup fails,
      /// the partly built object is disposed before the exception is rethrown.
      /// </summary>
      public TSIndexer(string fullPathToSourceFile)
         : base(new long[] { }, new bool[] { false }, fullPathToSourceFile, null)
      {
         try
         {
            this.progress = 0.0F;
            this.exitIndex = false;
            this.indexPath = Path.GetDirectoryName(fullPathToSourceFile) + @"\";
         }
         catch
         {
            Dispose();
            throw;
         }
      }  

      public TSIndexer()
         : base()
      { }

      public override void Start()
      {
         LnLog("TSIndexer::Start...");
         // Start returns as soon as the thread is started; the indexing happens in Run on that
         // thread, which receives a null argument.
         this.runThread = ThreadFactory.CreateThread(new ParameterizedThreadStart(Run));
         this.runThread.Name = "TS Index Thread";
         this.runThread.Priority = ThreadPriority.BelowNormal;
         this.runThread.Start(null);
         LogLn("TSIndexer::Start done.");
      }

      public override void Build()
      {
         LnLog("TSIndexer : Build...");
         // The demultiplexer is configured before the file source is added and connected to it.
         pDShowFactory.AddElecardMPEGDemux();
         ConfigMPEGDemuxer();
         pDShowFactory.AddAsyncFileSource(sourceFilename[0]);
         pDShowFactory.TryConnectAsyncFileSourceToMPEGDemux(false);
         LogLn("TSIndexer : Build done.");
      }

      public override void ValidateConvertGraphFilters()
      {
         LnLog("TSIndexer::ValidateConvertGraphFilters...");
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
         pDShowFactory.DShowUtility.ValidateElecardMpegDemultiplexer();
         LogLn("TSIndexer::ValidateConvertGraphFilters done.");
      }
      
      /// <summary>
      /// Called by Dispose...
      /// </summary>
      /// <param name="disposing"></param>
      protected override void Dispose(bool disposing)
      {
         LnLog("TSIndexer::Dispose...");
         if (!this.isDisposed)
         {
            try
            {
               // Clears the indexing state before the base cleanup; base.Dispose still runs if
               // this throws, because it sits in finally.
               this.progress = 0.0F;
               this.exitIndex = false;
               this.isIndexDone = false;
            }
            finally
            {
               base.Dispose(disposing);
            }
         }
         this.isDisposed = true;
         graphState = GraphState.Disposed;
         LogLn("TSIndexer::Dispose done.");
      }

      protected void FoundIndexFile()
      {
         LnLog("FoundIndexFile...");

         // With a source of "C:\v\rec.ts" and an extension of ".idx", ChangeExtension gives
         // "C:\v\rec.ts.idx". That is the same name GetOutputIndexFile builds while IndexPath is
         // still the source directory.
         string fileName = Path.ChangeExtension(sourceFilename[0], "ts" + targetFileExtension);
         if (!File.Exists(fileName))
         {
            // Polls every 100 ms until the file appears or exitIndex is set; if exitIndex ends the
            // wait first, the code below still runs with no file.
            do
            {
               Thread.Sleep(100);                  
            }
            while (!this.exitIndex && !File.Exists(fileName));
         }
         Log(String.Format("ts{0} file is found!!!", targetFileExtension));

         System.IO.FileInfo indexFileInfo = new FileInfo(fileName);
         // Length is read only if the file exists, since the wait may end through exitIndex before
         // the file appeared.
         long currentIndexFileLength = indexFileInfo.Exists ? indexFileInfo.Length : 0;
         Log(String.Format("Initial size: {0}", currentIndexFileLength.ToString()));
         if (indexFileInfo.Exists)
         {
            // Reads the length about every half second and keeps the largest value; a length that
            // did not grow is only logged. The loop ends only when exitIndex is set or the file no
            // longer exists.
            do
            {
               Thread.Sleep(500);
               if (this.exitIndex)
               {
                  break;
               }
               indexFileInfo.Refresh();
               Thread.Sleep(20);  // pause to SetLength() on the FileInfo object to take effect...
               long newIndexFileLength = indexFileInfo.Length;
               if (newIndexFileLength > currentIndexFileLength)
               {
                  currentIndexFileLength = newIndexFileLength;
               }
               else // no changes for this length of time...
               {                  
                  Log(String.Format("Final size: {0}", currentIndexFileLength.ToString()));
               }
            }
            while (indexFileInfo.Exists);
         }
         LogLn("FoundIndexFile done.");
      }

      protected string GetOutputIndexFile() 
      {
         // Joins indexPath, the source's file name and the target extension as plain strings:
         // "C:\v\" + "rec.ts" + ".idx" gives "C:\v\rec.ts.idx".
         string outFilename = Path.GetFileName(sourceFilename[0]);               
            outFilename = this.indexPath + outFilename + targetFileExtension;
         Log(String.Format("Index file output: {0}",outFilename));
         return (outFilename);
      }

      #region Properties
      public float Progress
      {
         get { return this.progress; }
      }
      /// <summary>
      /// Setting this changes only where GetOutputIndexFile points; FoundIndexFile still looks next
      /// to the source.
      /// </summary>
      public string IndexPath
      {
         get { return this.indexPath; }
         set { this.indexPath = value; }
      }
      #endregion
   }
}

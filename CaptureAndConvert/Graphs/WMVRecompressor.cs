/*
 * Holds the settings and run state for recompressing a Windows Media file into one or more chapter
 * outputs through a native CWMVRecompress object. Start launches Run on its own thread. Init
 * checks the split points against the chapter flags and sorts them, then splits the source name
 * into a base name and an extension and counts the chapters to produce. GetRecompressProgress and
 * GetRecompressStatus are callbacks that update convertProgress and status, which callers read
 * through the properties. Stop only sets isStopping; MonitorCompression polls that flag and then
 * aborts the recompressor that currentWmvRecompressor points at.
 */
using System;
using System.IO;
using System.Threading;
using System.Collections;
using System.Diagnostics;

using Microsoft.Win32;
using DirectShowLib;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
   public partial class WMVRecompressor
   {

      /// <summary>
      /// Observers are set through CompleteCallback and TranscodingProgressCallback; either one may
      /// stay null.
      /// </summary>
      OnComplete completeCallback = null;
      OnTranscodingProgress transcodingProgressCallback = null;

      protected string sourceFilename;
      protected string targetPath;
      protected string targetBasename; // base name (without extension format name)
      protected string targetFileExtension; // extension format name
      protected ArrayList outputFileNames; //converted filenames
      protected bool isOneChapterSplicing;
      /// <summary>
      /// Index of the last enabled chapter once Init has run; -1 until then.
      /// </summary>
      protected int desiredChapterIndex = -1;
      /// <summary>
      /// Init counts this, and it decides whether the run is one-chapter splicing.
      /// </summary>
      protected int numberOfTargetChapters = 0; // number of chapters to be converted.
      protected StreamContent streamContent = StreamContent.AudioVideo;      
      /// <summary>
      /// -1 means the stream index is not known yet.
      /// </summary>
      protected short audioStreamIndex = -1;
      protected short videoStreamIndex = -1;
      protected bool useFrames;
      protected long[] splitPoints;

      /// <summary>
      /// One flag per chapter; Init requires exactly one more flag than there are split points.
      /// </summary>
      protected bool[] createChapters;
      protected long durationMediaTime; // in 100-nanosecond units
      protected long actualDurationMediaTime; // in 100-nanosecond units
      protected double convertProgress;
      /// <summary>
      /// Last whole percent that was logged; it starts at -1 so that 0 is logged the first time.
      /// </summary>
      protected int lastConvertProgress;
      protected Thread runThread;
      protected Thread monitorThread;
      protected string wmvProfileFile;

      protected bool isPreProcessCompleted;
      protected bool isStopping;

      /// <summary>
      /// The weight of the current chapter and the progress finished before it;
      /// GetRecompressProgress combines them into convertProgress.
      /// </summary>
      protected double chapterDurationRatio = 0;
      protected double chapterCompressProgress = 0;

      protected CV_WMV_RECOMPRESS_STATUS status;
      /// <summary>
      /// The native object being run, which MonitorCompression reads to abort it; null means there
      /// is nothing to abort.
      /// </summary>
      protected unsafe CWMVRecompress* currentWmvRecompressor;
      
      protected bool debug = false;
      protected ApplicationSource appSrc;
      
      protected int userAspectRatioX = 0;
      protected int userAspectRatioY = 0;
      protected uint userVideoBitrateKBPS;

      /// <summary>
      /// Stores the arguments without checking them, unlike the SourceFilename and TargetPath
      /// setters; checking waits until Init. The split point array is kept by reference, so the
      /// sort in Init also reorders the caller's array.
      /// </summary>
      public WMVRecompressor(ApplicationSource appSrc, long[] splitPoints, bool[] desiredChapters, string sourceFilename, string targetPath)
      {
         this.sourceFilename = sourceFilename;
         this.targetPath = targetPath;
         this.outputFileNames = new ArrayList();
         this.splitPoints = splitPoints;
         this.createChapters = desiredChapters; // saved here for later use
         this.convertProgress = 0.0;
         this.lastConvertProgress = -1;
         this.runThread = null;
         this.monitorThread = null;
         this.chapterDurationRatio = 0.0;
         this.chapterCompressProgress = 0.0;
         this.debug = false;
         this.appSrc = appSrc;

    
         this.targetFileExtension = Constants.FILE_EXTENSION_WMV;
      }

      public void Start()
      {
         string mywords;

         mywords = "Start...";
         Logger.Log(String.Format("\r\n{0} {1}", LogPrefix(), mywords));

         // Run gets a thread of normal priority, and Start returns once that thread has started.
         this.runThread = ThreadFactory.CreateThread(new ThreadStart(Run));
         this.runThread.Name = "WM Recompress Thread";
         this.runThread.Start();

         mywords = "Start done.";
         Logger.Log(String.Format("{0} {1}\r\n", LogPrefix(), mywords));
      }
      public void Stop()
      {
         // Only sets the flag; MonitorCompression sees it within about half a second and aborts
         // the native run.
         this.isStopping = true;
      }
      #region Properties
      public CV_WMV_RECOMPRESS_STATUS Status
      {
         get { return this.status; }
      }
      public string WmvProfileFile
      {
         set { this.wmvProfileFile = value; }
         get { return this.wmvProfileFile; }
      }

      public bool IsPreProcessCompleted
      {
         get { return isPreProcessCompleted; }
      }
      public double DurationMediaTime
      {
         // Converts 100-nanosecond units to seconds: 36,000,000,000 becomes 3600.0.
         get { return durationMediaTime / 10000000.0; }
      }
      public long ActualDurationMediaTime
      {
         get { return actualDurationMediaTime; }
      }
      public double Progress
      {
         get { return this.convertProgress; }
      }
      public string SourceFilename
      {
         get { return sourceFilename; }
         // This checks that the file exists and then stores the value.
         set
         {
            if (!File.Exists(value))
            {
               throw new FileNotFoundException(value);
            }
            this.sourceFilename = value;
         }
      }
      public string TargetPath
      {
         set
         {
            if (!Directory.Exists(value))
            {
               throw new DirectoryNotFoundException(value);
            }
            this.targetPath = value;
         }
         get { return this.targetPath; }
      }
      public string[] OutputFiles
      {
         // Returns a new array copied from the list, so callers cannot change outputFileNames
         // through it.
         get { return this.outputFileNames.ToArray(typeof(string)) as string[]; }
      }

      public OnComplete CompleteCallback
      {
         get { return completeCallback; }
         set { completeCallback = value; }
      }

      public OnTranscodingProgress TranscodingProgressCallback
      {
         get { return transcodingProgressCallback; }
         set { transcodingProgressCallback = value; }
      }
      public bool UsingFrames
      {
         get { return useFrames; }
         set { useFrames = value; }
      }
      public bool IsOneChapterSplicing
      {
         get { return isOneChapterSplicing; }
      }
      public bool IsStopping
      {
         get { return isStopping; }
      }
      public uint UserVideoBitrateKBPS
      {
         get { return userVideoBitrateKBPS; }
         set { userVideoBitrateKBPS = value; }
      }

      public int UserAspectRatioX
      {
         get { return userAspectRatioX; }
         set { userAspectRatioX = value; }
      }

      public int UserAspectRatioY
      {
         get { return userAspectRatioY; }
         set { userAspectRatioY = value; }
      }

      #endregion

      //
      // Notify the observers of completion and progress
      //
      protected void OnCompleteProcess()
      {
         // The delegate is copied to a local before the null check, so clearing it between the
         // check and the call cannot lead to a call on null.
         OnComplete cb = completeCallback;
         if (cb != null)
         {
            cb();
         }
      }
      //
      protected void OnWMRecompressProgress()
      {
         OnTranscodingProgress cb = transcodingProgressCallback;
         if (cb != null)
         {
            cb(convertProgress);
         }
      }

      protected string GetTargetFilename(int n)
      {
         // With targetPath "D:\out", base name "show", n = 2 and extension ".wmv", the result is
         // "D:\out\show-2.wmv".
         return (Path.Combine(targetPath,targetBasename) + "-" + n + targetFileExtension);
      }

      protected void HandleRecorderException(int hr, string errMsg)
      {
         // Logs the exception and then always throws it, so this call never returns; Init relies
         // on that to stop before it uses a null or mismatched array.
         RecorderException re = new RecorderException(hr, errMsg);
         string mystring = String.Format("\r\n{0}", re.ToString());
         Logger.Log(String.Format("{0} {1}", LogPrefix(), mystring));
         throw re;
      }

      protected void SplitSourceFilename()
      {
         // A null source is only logged, and targetBasename and targetFileExtension keep their
         // earlier values.
         if (sourceFilename == null)
         {
            string message = "Source filename is null.";
            Logger.Log(String.Format("{0} {1}", LogPrefix(), message));
         }
         else
         {
            // The extension is taken from the last dot in the full path, dot included, while the
            // base name comes from the file name alone: "C:\v\show.wmv" gives ".wmv" and "show".
            int i = sourceFilename.LastIndexOf(".");
            if (i > 0)
            {
               targetFileExtension = sourceFilename.Substring(i);
               String fileName = Path.GetFileName(sourceFilename);
               targetBasename = fileName;
               targetBasename = Path.GetFileNameWithoutExtension(fileName);
            }
            else
            {
               // With no dot after the first character, the whole source string becomes the base
               // name and the WMV extension is assumed.
               targetFileExtension = Constants.FILE_EXTENSION_WMV; // default assumption
               targetBasename = sourceFilename;
            }
            String sourceMessage = String.Format("Source Video Filename: [{0}]", sourceFilename);
            Logger.Log(String.Format("{0} {1}", LogPrefix(), sourceMessage));
            String extensionMessage = String.Format("File Extension Name: {0}", targetFileExtension);
            Logger.Log(String.Format("{0} {1}", LogPrefix(), extensionMessage));
            String basenameMessage = String.Format("File Base Name: {0}", targetBasename);
            Logger.Log(String.Format("{0} {1}", LogPrefix(), basenameMessage));
         }
      }

      //
      // basic sanity checking for split points and chapters.
      // checks debug and chapter stuff
      //
      protected void Init()
      {
         string mywords, msg, desiredStr;
         int i, count;
         long[] sp;
         Exception myException = null;

         mywords = "Init...";
         Logger.Log(String.Format("\r\n{0} {1}", LogPrefix(), mywords));

         sp = splitPoints;
         if(sp == null)
         {
            // Split points must be given even when there are none; an empty array means one
            // chapter.
            HandleRecorderException(unchecked((int)0x80004005), "Split points were not specified.");
         }
         // Split points {600, 1200} divide the source into three chapters, so three flags are
         // required.
         if (sp.Length+1 != createChapters.Length)
         {
            HandleRecorderException(unchecked((int)0x80004005), "Number of chapters and number of split points do not match.");
         }
         if (!File.Exists(sourceFilename))
         {
            HandleRecorderException(unchecked((int)0x80004005), "Source file " + sourceFilename + " does not exist."); 
         }

         SplitSourceFilename();
                    
         try
         {
            this.Log("Sorting split points into ascending order...");
            // Sorts the stored array in place; the catch only logs before rethrowing.
            Array.Sort(splitPoints);
         }
         catch (Exception E)
         {
            myException = E;
            this.Log(myException.ToString());
            throw;
         }
      
         msg = "Splice points:";
         Logger.Log(String.Format("\r\n{0} {1}", LogPrefix(), msg));
         desiredStr = null;
         for (i = 0; i < splitPoints.Length; i++)
         {
            if ((i + 1) == splitPoints.Length)
               desiredStr = String.Format("{0}",    splitPoints[i]); // It's the last one, don't need the separator.
            else
               desiredStr = String.Format("{0}, ",  splitPoints[i]);
            Logger.Log(String.Format("{0} {1}", LogPrefix(), desiredStr));
         }
         // desiredStr is still null only when there were no split points.
         if (desiredStr == null)
         {
            msg = "Empty.";
            Logger.Log(String.Format("{0} {1}", LogPrefix(), msg));
         }

         msg = "Desired chapters:";
         Logger.Log(String.Format("\r\n{0} {1}", LogPrefix(), msg));
         desiredStr = null;
         for (i = 0; i < createChapters.Length; i++)
         {
            if ((i + 1) == createChapters.Length)
               desiredStr = String.Format("{0}",    createChapters[i]);
            else
               desiredStr = String.Format("{0}, ",  createChapters[i]);
            Logger.Log(String.Format("{0} {1}", LogPrefix(), desiredStr));
         }
                                       
         mywords = "\r\n";
         Logger.Log(String.Format("{0} {1}", LogPrefix(), mywords));

         i = 0;
         if (createChapters != null)
         {
            // Flags {false, true, false, true} give desiredChapterIndex 3 and a count of 2, which
            // is multiple-chapter splicing; {false, true, false} gives index 1 and one-chapter
            // splicing.
            foreach (bool b in createChapters)
            {
               if (b)
               {
                  desiredChapterIndex = i;
                  numberOfTargetChapters++;
               }
               i++;
            }
         }

         // With zero enabled chapters isOneChapterSplicing keeps whatever value it had before.
         count = numberOfTargetChapters;
         if(count > 1)
         {
            isOneChapterSplicing = false;
         }
         else if (count == 1)
         {
            isOneChapterSplicing = true;
         }

         if (isOneChapterSplicing)
         {
            desiredStr = String.Format("Current conversion is one-chapter splicing, interested chapter index = {0}", desiredChapterIndex);
            Logger.Log(String.Format("{0} {1}", LogPrefix(), desiredStr));
         }
         else
         {
            desiredStr = String.Format("Current conversion is multiple-chapters splicing, chapter number = {0}", count);
            Logger.Log(String.Format("{0} {1}", LogPrefix(), desiredStr));
         }

         // Debug logging is turned on only when the registry value, trimmed, is exactly "1".
         string data = RegistryEditor.Instance().Read(Constants.REG_DEBUG);
         if (data != null && data.Trim().Equals("1"))
         {
            debug = true;
         }
         desiredStr = String.Format("Debug status: {0}", debug.ToString());
         Logger.Log(String.Format("{0} {1}", LogPrefix(), desiredStr));

         mywords = "Init done.";
         Logger.Log(String.Format("{0} {1}\r\n", LogPrefix(), mywords));

      }

      protected unsafe void MonitorCompression() //monitorThread
      {
         try
         {
            LnLog("MonitorCompression...");
            
            // Polls every 500 ms; the pointer is read only after isStopping is set, so it refers
            // to whichever recompressor is current at that moment.
            while (!isStopping)
            {
               Thread t = Thread.CurrentThread;
               Thread.Sleep(500);
            }
            Log("MonitorCompression: aborting WM recompression...");
            CWMVRecompress* cur = currentWmvRecompressor;
            if (cur == null)
            {
               Log("currentWmvRecompressor refers to a NULL object. Return.");
               return;
            }
            Abort(cur);
            LogLn("MonitorCompression done.");
         }
         catch (Exception ex)
         {
            // Any exception, from the wait or from Abort, is logged here and not passed on.
            Log(String.Format("Encountered an exception in MonitorCompression.\r\n{0}", ex.ToString()));
         }
      }

      //
      //  callback, on progress (while building) 
      //
      protected void GetRecompressProgress(double progress)
      {
         int logProgress;

         // A chapterDurationRatio of 0.25, progress of 0.4 and chapterCompressProgress of 0.5 give
         // 0.6 overall, so logProgress is 60.
         double tempProgress = (chapterDurationRatio * progress) + chapterCompressProgress;
         convertProgress = tempProgress;
         logProgress = (int)(tempProgress * 100);
         // For non-negative values the first test equals logProgress % 10 == 0, so only each step
         // of ten percent is logged, and lastConvertProgress stops the same step from being logged
         // twice.
         if (((logProgress - (logProgress / 10) * 10) == 0) && (lastConvertProgress != logProgress))
         {
            lastConvertProgress = logProgress;
            string msg;
            msg = String.Format("Total progress: {0}", tempProgress.ToString());
            Logger.Log(String.Format("{0} {1}", LogPrefix(), msg));
         }
      }

      //
      //  callback with each status change
      //
      protected void GetRecompressStatus(int status)
      {         
         // Codes 0 to 6 map in order to the CV_WMT values; any other code leaves status as it was,
         // though it is still logged.
         switch (status)
         {
            case 0:
               this.status = CV_WMV_RECOMPRESS_STATUS.CV_WMT_INIT;
               break;
            case 1:
               this.status = CV_WMV_RECOMPRESS_STATUS.CV_WMT_ERROR;
               break;
            case 2:
               this.status = CV_WMV_RECOMPRESS_STATUS.CV_WMT_OPENED;
               break;
            case 3:
               this.status = CV_WMV_RECOMPRESS_STATUS.CV_WMT_STARTED;
               break;
            case 4:
               this.status = CV_WMV_RECOMPRESS_STATUS.CV_WMT_STOPPED;
               break;
            case 5:
               this.status = CV_WMV_RECOMPRESS_STATUS.CV_WMT_CLOSED;
               break;
            case 6:               
               this.status = CV_WMV_RECOMPRESS_STATUS.CV_WMT_EOF;
               break;
            default:
               break;
         }
         string msg = String.Format("Recompress status2: {0}", this.status.ToString());
         Logger.Log(String.Format("{0} {1}", LogPrefix(), msg));
      }

      protected string LogPrefix()
      {
         // Time first, then date, both in the formats of the current culture.
         return "[" + DateTime.Now.ToLongTimeString() + ", " + DateTime.Now.ToShortDateString() + "]";
      }
      protected void Log(string msg)
      {
         Logger.Log(String.Format("{0} {1}", LogPrefix(), msg));
      }
      /// <summary>
      /// LogLn adds a line break after the message and LnLog adds one before it, so the two
      /// together frame a block in the log.
      /// </summary>
      protected void LogLn(string msg)
      {
         Logger.Log(String.Format("{0} {1}\r\n", LogPrefix(), msg));
      }
      protected void LnLog(string msg)
      {
         Logger.Log(String.Format("\r\n{0} {1}", LogPrefix(), msg));
      }
   }
}

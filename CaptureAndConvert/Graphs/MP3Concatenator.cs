using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.IO;
using System.Threading;
using util = CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    // class to concatenate several mp3s into one, using a list file written to the temp folder
    public class MP3Concatenator : ConvertGraph
    {
        /// <summary>
        /// Only the ffmpeg executable is needed; it is looked up in the install folder, not the
        /// DirectShow path.
        /// </summary>
        public static string[] stockFilterFileNames =
        {
            Constants.ffmpegExeFileName
        };

        private bool isDisposed = false;

        private string concatFilename = null;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="splitPoints">An array of time points, in units of 100 ns assuming order
        /// by increasing value and no duplicates.  May be null if no "edits" are requested.  Otherwise,
        /// used for segmentation both because it marks boundaries for separate conversions and also
        /// needed because overlays are reset at these points.</param>
        /// <param name="sourceFilename">Input filenames</param>
        /// <param name="targetPath">Output path: This could be a filename, if not given then it means 
        /// that the source file extension will be changed to ".mp3", or alternately it could just
        /// be a the output path (i.e., directories only, ex: "C:\Converted".</param>
        /// <remarks>If segmentation points are given must be for 
        /// followed.  The following holds for the various elements of the arrays: there are the same
        /// number of elements in the arrays.  In the split points array, these should be in ascending
        /// order, and the [i+1]-st element of splitPoints must be > the [i] element.  This is checked
        /// in CheckSegmentationParamsOK and will lead to ArgumentExceptions.  If, say, the [i] element
        /// == the [i+1] element, then the system will overwrite the i-th element with 0.  enabledSeg[i]
        /// indicates whether the i-th segment is "enabled", i.e., convert it. 
        /// </remarks>
        public MP3Concatenator(long[] splitPoints, bool[] enabledSegments, string[] sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            try
            {
                concatFilename = null;
                targetFileExtension = Constants.FILE_EXTENSION_MP3;
            }
            catch
            {
                if (this is IDisposable)
                {
                    (this as IDisposable).Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// constructor
        /// </summary>
        public MP3Concatenator()
        {
            try
            {
                concatFilename = null;
            }
            catch
            {
                if (this is IDisposable)
                {
                    (this as IDisposable).Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// Does graph building: For this graph this is just creating the concat file
        /// </summary>
        public override void Build()
        {
            LnLog("MP3Concatenator::Build...");

            // Build is valid only on an empty graph, so a second Build call fails.
            if (graphState != GraphState.Init)
            {
                // this is internal error, we can't handle it gracefully
                // bad state to add filter
                HandleRecorderException(Constants.E_FAIL, Messages.InvalidBuildState);
            }

            TextWriter txt = null;
            try
            {
                // write the concat file
                pDShowFactory.DShowUtility.CheckAndCreateCVTempFolder();

                // A GUID in the list file name keeps concurrent concatenations from colliding;
                // CreateNew throws instead of overwriting an existing file.
                Guid filenameGuid = Guid.NewGuid();

                // generate unique filename
                string fn = Path.Combine(Constants.DefaultDVRTempFolder, "CV247Concat-" + targetBasename + "-" + filenameGuid.ToString() + Constants.FILE_EXTENSION_TXT);

                concatFilename = fn;
                Log(String.Format("concatFilename: {0}", fn));
                txt = new StreamWriter(new FileStream(concatFilename, FileMode.CreateNew, FileAccess.Write, FileShare.None));

                bool debug = pDShowFactory.DShowUtility.IsDebugEnabled();

                for (int index = 0; index < sourceFilename.Length; ++index)
                {
                    // Each single quote in a path is written as '\'' so the ffmpeg concat list
                    // parses it; the file order sets the order of the joined audio.
                    txt.WriteLine("file '" + sourceFilename[index].Replace("'", "'\\''") + "'");

                    if (debug)
                    {
                        Log("file '" + sourceFilename[index] + "'");
                    }

                }
            }
            finally
            {
                // The writer is closed even on failure, so ffmpeg can open the list and Dispose
                // can delete it.
                if (txt != null)
                {
                    // close file
                    txt.Close();
                }
                LogLn("MP3Concatenator done.");
            }

            // set state
            graphState = GraphState.Built;

            LogLn("Build done.");
        }

        /// <summary>
        /// Kicks off run by beginning to send commands to the run thread via events
        /// </summary>
        public override void Start()
        {
            LnLog("MP3Concatenator::Start...");

            // Conversion runs on its own thread; Run receives null as its event argument.
            Thread newRunThread = util.ThreadFactory.CreateThread(new ParameterizedThreadStart(this.Run));
            runThread = newRunThread;
            newRunThread.Name = "MP3 concatenate thread";

            // start the run thread
            runThread.Start(null);

            LogLn("ToMP3ConvertGraph::Start done.");
        }

        /// <summary>
        /// Validate filter graph filters
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("MP3Concatenator::ValidateConvertGraphFilters...");

            foreach (string s in stockFilterFileNames)
            {
                LnLog(String.Format("Checking '{0}'...", s));
                string str = Constants.DVRInstallFolder + s;
                if (!File.Exists(str))
                {
                    util.DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find file!", str);
                }
            }

            LogLn("MP3Concatenator::ValidateConvertGraphFilters done.");
        }

        protected override void Run(object runThreadEvent)
        {
            Exception exc = null;

            try
            {
                LnLog("MP3Concatenator::Run...");

                // All sources are joined into one output, so exactly one target file name is
                // requested.
                string outputFilename = GetTargetFilename(1);

                this.outputFileNames.Add(outputFilename);

                Process proc = new Process();

                proc.StartInfo.UseShellExecute = false;
                proc.StartInfo.CreateNoWindow = true;
                proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                proc.StartInfo.FileName = Constants.DVRInstallFolder + Constants.ffmpegExeFileName;
                // With "-c copy" the streams are copied without re-encoding, so all inputs must
                // share compatible MP3 parameters; paths are quoted to allow spaces.
                proc.StartInfo.Arguments = "-f concat -i \"" + this.concatFilename + "\" -c copy \"" + outputFilename + "\"";
                proc.StartInfo.RedirectStandardError = false;
                proc.StartInfo.RedirectStandardOutput = false;

                proc.Start();

                // Waiting in one-second steps until the process exits; a non-zero ffmpeg exit
                // code is reported as a failure.
                while (!proc.HasExited)
                {
                    proc.WaitForExit(1000);
                }

                if (proc.ExitCode != 0)
                {
                    throw new InvalidOperationException(String.Format("ffmpeg exited with code {0}", proc.ExitCode));
                }

                RunEnd(true);
            }
            catch (Exception e)
            {
                exc = e;
                OnFailure(e);
            }
            finally
            {
                Log($"Transcoding state: {GraphState.GetName(typeof(GraphState), this.graphState)}");

                LogLn("MP3Concatenator::Run done.");
            }
        }

        #region IDisposable Members

        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            LnLog("MP3Concatenator::Dispose...");

            if (!isDisposed)
            {
                try
                {
                    if (disposing)
                    {
                        // The temporary list file is deleted only on explicit disposal;
                        // finalisation leaves it in place.
                        if (this.concatFilename != null && File.Exists(this.concatFilename))
                        {
                            File.Delete(this.concatFilename);
                        }
                    }
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            isDisposed = true;
            this.graphState = GraphState.Disposed;
            LogLn("MP3Concatenator::Dispose done.");
        }

        #endregion
    }
}

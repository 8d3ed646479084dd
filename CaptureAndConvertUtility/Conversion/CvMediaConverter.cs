/*
 * Runs one background media conversion of a single source file to a destination path, with
 * progress reporting and friendlier error messages. Start checks the source, stops any earlier
 * run, clears the destination and then starts a low-priority worker thread. The worker builds a
 * conversion context, lets a factory-made converter run with this object as its progress monitor,
 * and moves the first output file from a per-instance temp folder to the destination. It then
 * raises the base finished or aborted event. OnProcedureAborted rewrites known failure types into
 * AlroTiaError messages before passing the event on.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.IO;
using System.ComponentModel.Design;

using CaptureAndConvert;
using CaptureAndConvert.Graphs;
using ElvaRia.Components.MediaEditor;
using FenviNor;
using FenviNor.Log;
using ElvaRia.Upload.Components.Conversion;
using ElvaRia.Upload;
using ElvaRia.Components.MediaEditor.VideoConversion;


namespace CaptureAndConvertUtility.Conversion
{
    /// <summary>
    /// Implements IProgressMonitor so the converter it creates can push progress into it. Stop,
    /// WaitForFinish and Start share hdlThdProcess and the inherited blStopping flag, so calls on
    /// one instance from several threads must be kept in order by the caller.
    /// </summary>
    internal class CvMediaConverter : CvConverter, IProgressMonitor
    {
        // Conversion control parameters
        private const bool HIGH_QUALITY_CONVERTION = true;
        /// <summary>
        /// A user bitrate below this is not passed to the converter, so the converter's own choice
        /// applies; for example 250 is ignored and 300 is passed on.
        /// </summary>
        private const int MIN_USER_VIDEO_BITRATE_KBPS = 300;

        // Extension names of supported media source files
        private const string MEDIA_SOURCE_FILE_EXTENSION_AVI = ".avi";
        private const string MEDIA_SOURCE_FILE_EXTENSION_WMV = ".wmv";
        private const string MEIDA_SOURCE_FILE_EXTENSION_ASF = ".asf";
        private const string MEDIA_SOURCE_FILE_EXTENSION_MPG = ".mpg";
        private const string MEDIA_SOURCE_FILE_EXTENSION_MPEG = ".mpeg";

        /// <summary>
        /// Defaults give a 0 to 100 range until the converter sets Minimum and Maximum through the
        /// interface.
        /// </summary>
        private int _minimum = 0;
        private int _maximum = 100;
        private int _value = 0;

        /// <summary>
        /// 0 means free and 1 means held; changed only through Interlocked in BeginProgressUpdate
        /// and EndProgressUpdate.
        /// </summary>
        private int intProgressLock;
        /// <summary>
        /// Fixed for the life of the instance, so the same token is handed to every caller that
        /// wins the progress lock.
        /// </summary>
        private string strUpdateStamp;

        /// <summary>
        /// When set, Progress reads from it instead of the min/max/value fields, and
        /// DisposeConversionGraph stops and releases it.
        /// </summary>
        private ConvertGraph hdlCntConversionGraph;
        private string strProfileFilePath;
        private Thread hdlThdProcess;
        /// <summary>
        /// Owns the temp folder where the converter writes its output before it is moved to
        /// DestinationFilePath.
        /// </summary>
        private CvTempFileController hdlCtrlTmpFile;

        #region IProgressMonitor Members

        int IProgressMonitor.Minimum
        {
            get { return _minimum; }
            set { _minimum = value; }
        }

        /// <summary>
        /// The value is stored before SignalHandle is set, so anything woken by the signal reads
        /// the new value.
        /// </summary>
        int IProgressMonitor.Value
        {
            get { return _value; }
            set
            {
                _value = value;
                SignalHandle.Set();
            }
        }

        /// <summary>
        /// Gives a fraction, not a percent: with Minimum 0, Maximum 100 and Value 25 it returns
        /// 0.25.
        /// </summary>
        public double Progress
        {
            get
            {
                if (hdlCntConversionGraph != null) return hdlCntConversionGraph.Progress;
                // Done in double, so if Maximum equals Minimum the result is NaN or infinity
                // rather than an exception.
                return (Convert.ToDouble(_value) - Convert.ToDouble(_minimum))/
                    (Convert.ToDouble(_maximum) - Convert.ToDouble(_minimum));
            }
        }

        int IProgressMonitor.Maximum
        {
            get { return _maximum; }
            set { _maximum = value; }
        }

        // Messages, the video title and the merge buttons belong to the chapter merge: this worker reports progress only.
        void IProgressMonitor.UpdateMessage(string msg, Exception ex) { }
        void IProgressMonitor.UpdateVideoTitle(string title) { }
        void IProgressMonitor.EnableStartMergeControl(bool toEnable) { }
        void IProgressMonitor.EnableStopMergeControl(bool toEnable) { }
        void IProgressMonitor.ShowStartMergeControl() { }
        void IProgressMonitor.ShowStopMergeControl() { }
        #endregion

        public string ProfileFilePath
        {
            get
            {
                return strProfileFilePath;
            }
            set
            {
                // Resolved against the current directory at assignment time, so a relative name
                // such as "a.prx" becomes a full path then; a later change of directory does not
                // affect it.
                strProfileFilePath = (value == null) ? string.Empty : Path.GetFullPath(value);
            }
        }

        public ApplicationSource ProfileType { get; set; }

        /// <summary>
        /// Only used when at least MIN_USER_VIDEO_BITRATE_KBPS; the default 0 leaves the bitrate to
        /// the converter.
        /// </summary>
        public int UserVideoBitrateKBPS { get; set; }

        public ConversionStrategy UserConversionStrategy { get; set; }

        public ElvaRia.Components.ProfileManager.Profiles? UserProfileValue { get; set; }

        public MP4Profiles? Mp4Profile { get; set; }

        public H264Encoder? H264Encoder { get; set; }

        /// <summary>
        /// Any failure other than a thread abort is logged and swallowed, so the object can be left
        /// with hdlCtrlTmpFile still null; Dispose and ReleaseResource check for that.
        /// </summary>
        public CvMediaConverter()
        {
            try
            {
                intProgressLock = 0;
                strUpdateStamp = Guid.NewGuid().ToString();
                strProfileFilePath = string.Empty;
                hdlThdProcess = null;
                hdlCntConversionGraph = null;
                this.ProfileType = ApplicationSource.EnterpriseEdition;

                // A new GUID per instance keeps each converter's temp files in their own
                // subfolder.
                hdlCtrlTmpFile = new CvTempFileController(@"ElvaRia\ElvaRia Online\Upload Service\" + Guid.NewGuid().ToString());
                this.UserConversionStrategy = ConversionStrategy.RequestedStrategy;
            }
            catch (ThreadAbortException threadException)
            {
                throw (threadException);
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, "Error occurred while initializing a converter.",
                    "{2C85CE83-F240-4430-9D29-B66338C60802}");
            }
        }

        /// <summary>
        /// Runs the same release path as Dispose, with disposing false, when Dispose was never
        /// called.
        /// </summary>
        ~CvMediaConverter()
        {
            this.Dispose(false);
        }

        public override void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The graph and temp files are released only while blDisposed is false; the base Dispose
        /// is called in every case.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!blDisposed)
            {
                this.ReleaseResource();
                if (hdlCtrlTmpFile != null) hdlCtrlTmpFile.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Returns once the worker thread starts; completion is reported later through
        /// OnProcedureFinished or OnProcedureAborted from that thread. The parameter is not used.
        /// </summary>
        public override void Start(object parameter)
        {
            CvEventArgs e = null;
            try
            {
                try
                {
                    // Cleared first because Stop returns at once when blStopping is already true;
                    // without this, a second Start would not abort the earlier worker.
                    blStopping = false;
                    e = new CvEventArgs();

                    // An empty path is caught before File.Exists; both cases throw
                    // FileNotFoundException, which the catch below turns into an aborted event.
                    if (this.SourceFilePath.Length == 0)
                    {
                        throw new FileNotFoundException("Cannot no file to convert.");
                    }

                    if (!File.Exists(this.SourceFilePath))
                    {
                        throw new FileNotFoundException("Cannot no file to convert.", this.SourceFilePath);
                    }

                    // stop existing conversion thread
                    this.Stop();
                    // Blocks until the aborted worker ends, so two workers never write to the same
                    // destination or temp folder. blStopping is then cleared because Stop left it
                    // set.
                    this.WaitForFinish();
                    blStopping = false;

                    // make sure path is ready
                    CvFileController.DeleteFileIfExists(this.DestinationFilePath);
                    // Ensures a shared folder under the system temp path exists; the converter
                    // itself writes into hdlCtrlTmpFile.TempPath.
                    this.CreateTemporaryDirectoryForConversion();

                    // use generic method for all conversion request
                    LoggerManager<CvLogger>.RecordMessage(null,
                        string.Format("Use generic method to convert. File: {0}",
                        this.SourceFilePath), "{397707C7-35F1-419f-953D-719647389551}");
                    // The worker runs ConvertToWmv for every source type; the lowest priority
                    // keeps it behind other threads of the process.
                    hdlThdProcess = new Thread(new ThreadStart(this.ConvertToWmv));
                    hdlThdProcess.Priority = ThreadPriority.Lowest;
                    hdlThdProcess.Start();
                }
                catch (ThreadAbortException threadException)
                {
                    this.blStopping = true;
                    LoggerManager<CvLogger>.RecordMessage(null,
                        string.Format("Start conversion process is stopped. File: {0}", this.SourceFilePath),
                        "{295E47B5-54FA-4725-8E0C-81397A7C8E9C}");
                    e.Exception = threadException;
                }
                catch (Exception ex)
                {
                    this.blStopping = true;
                    LoggerManager<CvLogger>.RecordMessage(ex,
                        "Error occurred while starting up upload. File: " + this.SourceFilePath,
                        "{6F3B573D-D974-447d-850C-F5B6F85EEBE0}");
                    e.Exception = ex;
                }
            }
            finally
            {
                // blStopping is true here only when a catch above ran, so a successful start
                // raises no event from this thread.
                if (this.blStopping)
                {
                    this.OnProcedureAborted(e);
                }
            }
        }

        /// <summary>
        /// Sets blStopping before aborting, so repeated calls do nothing until Start clears the
        /// flag. It does not wait; callers that need the thread gone call WaitForFinish afterwards.
        /// </summary>
        public override void Stop()
        {
            if (this.blStopping) return;

            this.blStopping = true;
            if (hdlThdProcess != null)
            {
                try
                {
                    // Abort is called only on a thread that has started and not yet ended. A
                    // ThreadStateException from a state change between this check and Abort is
                    // logged, not thrown.
                    if ((hdlThdProcess.ThreadState &
                        (System.Threading.ThreadState.Unstarted | System.Threading.ThreadState.Stopped | System.Threading.ThreadState.Aborted)) == 0)
                    {
                        hdlThdProcess.Abort();
                    }
                }
                catch (ThreadAbortException ex)
                {
                    throw (ex);
                }
                catch (ThreadStateException threadEx)
                {
                    LoggerManager<CvLogger>.RecordMessage(threadEx, null, "{DF06D600-B610-4469-AAB5-56F8603B531F}");
                }
                catch (Exception ex)
                {
                    LoggerManager<CvLogger>.RecordMessage(ex, "Error occurred while trying to stop the conversion.",
                        "{8619E3C0-DFD4-4c78-A979-4F93B0C8C2E6}");
                }
            }
        }

        public override void Abort()
        {
            this.Stop();
        }

        /// <summary>
        /// Unlike Stop, unexpected errors here are logged and then rethrown to the caller.
        /// </summary>
        public override void WaitForFinish()
        {
            // The worker thread is skipped because joining the current thread would never return.
            if (hdlThdProcess != null && Thread.CurrentThread != hdlThdProcess)
            {
                try
                {
                    if ((hdlThdProcess.ThreadState &
                        (ThreadState.Unstarted | ThreadState.Stopped | ThreadState.Suspended | ThreadState.Aborted)) == 0)
                    {
                        // Join has no timeout, so this waits as long as the worker runs.
                        hdlThdProcess.Join();
                    }
                }
                catch (ThreadAbortException ex)
                {
                    throw (ex);
                }
                catch (ThreadStateException threadEx)
                {
                    LoggerManager<CvLogger>.RecordMessage(threadEx, null, "{2FC4376D-9985-45d7-B77F-B3810C51C7D2}");
                }
                catch (Exception ex)
                {
                    LoggerManager<CvLogger>.RecordMessage(ex, "Error occurred while waiting for conversion thread stops.",
                        "{18902D29-F340-4340-B40B-76394A2788FB}");
                    throw (ex);
                }
            }
        }

        /// <summary>
        /// Runs on the worker thread. Exceptions are turned into the event argument rather than
        /// thrown, and exactly one of the finished or aborted events is raised at the end. An abort
        /// from Stop is caught below but re-raised by the runtime after the catch, so the finally
        /// still disposes the converter while the code after it does not run.
        /// </summary>
        private void ConvertToWmv()
        {
            // the var indicates if conversion is successful
            bool blRet = false;
            CvEventArgs eventArg = new CvEventArgs();

            IVideoConverter converter = null;
            try
            {
                ConversionContext context = new ConversionContext();
                {
                    context.ApplicationSource = this.ProfileType;
                    // One enabled segment, one source file and no split points ask for the whole
                    // file to be converted as one piece.
                    context.EnabledSegments = new bool[] { true };
                    context.SourceFileNames = new string[] { this.SourceFilePath };
                    context.SplitPoints = new long[] { };
                    context.UseFrame = false;
                    context.TargetDirectory = this.hdlCtrlTmpFile.TempPath;
                    context.Strategy = this.UserConversionStrategy;

                    if (this.UserProfileValue.HasValue)
                    {
                        context.SetValue("ProfileValue", this.UserProfileValue.Value);
                    }
                    // Each optional setting is added only when present, so the converter can tell
                    // "not set" from a value.
                    if (this.UserVideoBitrateKBPS >= MIN_USER_VIDEO_BITRATE_KBPS)
                    {
                        context.SetValue("UserVideoBitrateKBPS", this.UserVideoBitrateKBPS);
                    }

                    if (this.Mp4Profile.HasValue)
                    {
                        context.SetValue("Mp4Profile", this.Mp4Profile.Value);
                    }

                    if (this.H264Encoder.HasValue)
                    {
                        context.SetValue("H264Encoder", this.H264Encoder.Value);
                    }
                }
                // The factory picks the converter from the context; a null result is treated like
                // a conversion error.
                converter = VideoConverterFactory.CreateConverter(context);
                if (converter == null) throw new AlroTiaError("Unable to create a conversion instance.");
                
                // The converter finds this object as its IProgressMonitor through the container,
                // which is how Value and SignalHandle get updated during Run.
                ServiceContainer services = new ServiceContainer();
                services.AddService(typeof(IProgressMonitor), this);
                services.AddService(typeof(ConversionContext), context);
                converter.Run(services);

                // Only an abort that also has an error counts as failure here; the partial first
                // output is removed so it cannot be mistaken for a result.
                if (converter.Aborted && converter.HasError)
                {
                    // it must be conversion error
                    try
                    {
                        if (converter.OutputFileNames != null && converter.OutputFileNames.Length > 0 &&
                            !string.IsNullOrEmpty(converter.OutputFileNames[0]) && File.Exists(converter.OutputFileNames[0]))
                        {
                            File.Delete(converter.OutputFileNames[0]);
                        }
                    }
                    catch (Exception ex)
                    {
                        LoggerManager<CvLogger>.RecordMessage(ex,
                            string.Format("Failed to delete the partially converted file. File: {0}",
                            converter.OutputFileNames[0]), "{CEF30221-2763-419F-AB81-B770CB3D9778}");
                    }

                    // The failure is thrown as AlroTiaError, so OnProcedureAborted may replace the
                    // message with one found in the log file.
                    throw new AlroTiaError("Conversion failed. Please check the log file for more details.");
                }

                // A run without errors is still checked: the first output name must exist on disk
                // before the move.
                if (converter.OutputFileNames == null || converter.OutputFileNames.Length < 1)
                {
                    throw new AlroTiaError("Conversion failed. The output file is missing, but there is no error reported from the conversion process. Please exam the conversion log for details.");
                }
                string outputFileName = converter.OutputFileNames[0];
                if (string.IsNullOrEmpty(outputFileName) || !File.Exists(outputFileName))
                {
                    throw new AlroTiaError("Conversion failed. The output file cannot be found, but there is no error reported from the conversion process. Please exam the conversion log for details.");
                }

                try
                {
                    // make sure the destination directory exists
                    string dest = Path.GetDirectoryName(this.DestinationFilePath);
                    CvFileController.CreateDirectoryIfNotExists(dest);
                    // Start deleted any file at the destination, so the move does not fail because
                    // the target already exists.
                    File.Move(outputFileName, this.DestinationFilePath);
                }
                catch (IOException ioEx)
                {
                    // If the move fails but a non-empty file is already at the destination, the
                    // failure is only logged and the run counts as a success.
                    bool blThrowException = true;
                    try
                    {
                        FileInfo fiDestination = new FileInfo(this.DestinationFilePath);
                        if (fiDestination.Exists && fiDestination.Length > 0L)
                        {
                            LoggerManager<CvLogger>.RecordMessage(ioEx,
                                "Conversion process was not able to move the converted file to the target location.",
                                "{7DBED6A2-20F1-4FC8-B37F-F072849859DA}");
                            blThrowException = false;
                        }
                    }
                    catch (Exception ex)
                    {
                        LoggerManager<CvLogger>.RecordMessage(ex,
                            string.Format("Unable to examinate the output file in the destination directory. File: {0}", this.DestinationFilePath),
                            "{141D498A-5043-40AD-A578-30C1C2A80F78}");
                    }
                    if (blThrowException)
                    {
                        throw new AlroTiaError(string.Format("Conversion process was not able to move the converted file to the target location. Error: {0}", ioEx.Message), ioEx);
                    }
                }
                // Reached only after a successful move, or a failed move with a usable destination
                // file.
                blRet = true;
            }
            catch (ExternalException extEx)
            {
                // process important external exception seperately, so it can be logged elsewhere
                eventArg.Exception = extEx;
            }
            catch (Exception ex)
            {
                // Any other failure, including the AlroTiaError thrown above, is handed to
                // OnProcedureAborted through the event argument.
                eventArg.Exception = ex;
            }
            finally
            {
                try
                {
                    // Errors while disposing the converter are ignored so they cannot replace the
                    // result of the run.
                    if (converter != null) converter.Dispose();
                }
                catch { }
            }

            // Raised after the converter is disposed, so handlers see its resources already freed.
            if (blRet)
            {
                this.OnProcedureFinished(eventArg);
            }
            else
            {
                this.OnProcedureAborted(eventArg);
            }
        }

        #region IProgressManager Members

        /// <summary>
        /// Returns the stamp to the first caller that moves the lock from 0 to 1 and null to every
        /// caller while it is held; for example two callers in a row get the stamp and then null.
        /// </summary>
        public string BeginProgressUpdate()
        {
            try
            {
                if (Interlocked.CompareExchange(ref intProgressLock, 1, 0) == 0)
                {
                    return this.strUpdateStamp;
                }
                return null;
            }
            catch (ThreadAbortException ex)
            {
                throw (ex);
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{6F236371-4E11-4327-AC23-B6D50C2C1540}");
                return null;
            }
        }

        /// <summary>
        /// Releases only for the matching stamp, so a null from a failed BeginProgressUpdate is
        /// ignored and cannot free someone else's hold.
        /// </summary>
        public void EndProgressUpdate(string updateStamp)
        {
            try
            {
                if (!string.IsNullOrEmpty(updateStamp) &&
                    string.Compare(updateStamp, this.strUpdateStamp, false) == 0)
                {
                    Interlocked.Exchange(ref intProgressLock, 0);
                }
            }
            catch (ThreadAbortException ex)
            {
                throw (ex);
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{C9D975F7-A02C-4fd4-930E-469060E7724E}");
            }
        }

        #endregion

        /// <summary>
        /// Turns the raw failure into a user-facing AlroTiaError where the type is recognized, logs
        /// the original, and always raises the base aborted event, even when the mapping itself
        /// throws.
        /// </summary>
        protected override void OnProcedureAborted(EventArgs e)
        {
            // make sure it gets a cvEventArg and a non-null exception
            CvEventArgs args = null;
            Exception exOriginal = null;

            try
            {
                // Events of another type go to the base handler unchanged, through the finally
                // below.
                if (e == null || (!(e is CvEventArgs))) return;
                args = (CvEventArgs)e;

                // start to process exceptions
                if (args.Exception == null && !string.IsNullOrEmpty(args.Message))
                {
                    // A message without an exception becomes a plain Exception; it is not mapped
                    // or logged.
                    args.Exception = new Exception(args.Message);
                }
                else
                {
                    // The checks below run in this order and only the first matching type is used;
                    // an exception that matches none keeps its original object and is only logged.
                    exOriginal = args.Exception;
                    if (exOriginal is MissingComponentException)
                    {
                        MissingComponentException missingComponentEx = (MissingComponentException)exOriginal;
                        args.Exception =
                            new AlroTiaError(string.Format("Missing Component: {0}. Please install the missing component/codec.",
                            missingComponentEx.MissingComponent));
                    }
                    else if (exOriginal is MultimediaException)
                    {
                        MultimediaException mulEx = (MultimediaException)exOriginal;
                        args.Exception = new AlroTiaError(mulEx.Message);
                    }
                    else if (exOriginal is UnsupportedSourceException)
                    {
                        UnsupportedSourceException unsupportEx = (UnsupportedSourceException)exOriginal;
                        args.Exception =
                            new AlroTiaError(string.Format("Conversion failed. File format {0} is not supported.{1}",
                            Path.GetExtension(this.SourceFilePath).Trim(new char[] { '.' }),
                            unsupportEx.Message));
                    }
                    else if (exOriginal is RecorderException)
                    {
                        RecorderException recEx = (RecorderException)exOriginal;
                        // The message is lowered once so the substring tests ignore case; for
                        // example "SetRange failed" matches "setrange" and gets the duration
                        // message.
                        string exMsgLower = recEx.Message.ToLower();
                        string recoverMsg = null;
                        if (exMsgLower.Contains("setrange"))
                        {
                            recoverMsg =
                                string.Format("Conversion failed. The duration of this video is not available or it is too short.{0}",
                                recEx.Message);
                        }
                        else if (recEx.HResult == -2147220985 ||
                            (exMsgLower.Contains("source") && exMsgLower.Contains("avi splitter")))
                        {
                            recoverMsg =
                                string.Format("Conversion failed. This video doesn't have a valid audio stream.{0}",
                                recEx.Message);
                        }
                        else if (recEx.HResult == Constants.E_FAIL ||
                            (exMsgLower.Contains("output") && exMsgLower.Contains("pin") && exMsgLower.Contains("avi splitter")))
                        {
                            recoverMsg =
                                string.Format("Conversion failed. This video doesn't have a valid audio stream. {0}",
                                recEx.Message);
                        }
                        else if (recEx.HResult == -2147467262 ||
                            (exMsgLower.Contains("ifilesinkfilter interface")))
                        {
                            recoverMsg =
                                string.Format("Conversion failed. This video doesn't have a compatible video stream. {0}",
                                recEx.Message);
                        }

                        // A RecorderException that matched no pattern still becomes an
                        // AlroTiaError, with a generic lead-in in front of its own message.
                        if (string.IsNullOrEmpty(recoverMsg))
                        {
                            args.Exception =
                                new AlroTiaError(
                                string.Format("The program cannot convert this video. {0}",
                                recEx.Message));
                        }
                        else
                        {
                            args.Exception = new AlroTiaError(recoverMsg);
                        }
                    }
                    else if (exOriginal is AlroTiaError)
                    {
                        // A AlroTiaError keeps its own message unless the log file yields a more
                        // specific one.
                        string msg = this.GetErrorMessageFromLogFile(exOriginal.Message,
                            LoggerManager<CvLogger>.Logger.LogFilePath);
                        if (!string.IsNullOrEmpty(msg))
                        {
                            args.Exception = new AlroTiaError(msg);
                        }
                    }
                    else if (exOriginal is ApplicationException)
                    {
                        // Keeps the message but changes the type to AlroTiaError.
                        args.Exception = new AlroTiaError(exOriginal.Message);
                    }
                    else if (exOriginal == null)
                    {
                        // Reached when both Exception and Message are empty, so the argument still
                        // carries an exception, with an empty or null message.
                        args.Exception = new Exception(args.Message);
                    }

                    // record exceptions
                    if (exOriginal != null)
                    {
                        // The original exception is logged, not the mapped one, so the log keeps
                        // the raw type and message.
                        LoggerManager<CvLogger>.RecordMessage(exOriginal, null, "{FDFF3850-D883-4182-A7FB-A2060BFD4135}");
                    }
                }
            }
            catch (ThreadAbortException ex)
            {
                throw (ex);
            }
            catch (Exception ex)
            {
                // keep same with original eventargs
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{AC44D1E2-9E60-46b0-9529-05641D8702DA}");
            }
            finally
            {
                // make sure -1 event is raised
                if (args == null)
                {
                    // args is null when the event was of another type or the cast failed; the
                    // untouched original is passed on.
                    base.OnProcedureAborted(e);
                }
                else
                {
                    base.OnProcedureAborted(args);
                }
            }
        }

        /// <summary>
        /// Returns a replacement message or null; any failure, such as a missing or locked log, is
        /// logged and gives null, so the caller keeps the original message.
        /// </summary>
        private string GetErrorMessageFromLogFile(string exceptionMsg, string logFilePath)
        {
            try
            {
                if (string.IsNullOrEmpty(exceptionMsg)) return null;

                // The log is read only for messages with this text, and the only pattern found in
                // it is "SetRange failed".
                if (exceptionMsg.Contains("Unidentified error."))
                {
                    // get file duration failed
                    FileInfo fiLog = new FileInfo(logFilePath);
                    // Logs over 10485760 bytes (10 MiB) are not read, which limits how much text
                    // is loaded into memory.
                    if (fiLog.Exists && fiLog.Length <= 10485760L)
                    {
                        // The log is copied to a temp file and the copy is read, rather than
                        // opening the log file directly.
                        string tempLogPath = hdlCtrlTmpFile.GetTempFile(Path.GetExtension(fiLog.FullName), true);
                        File.Copy(fiLog.FullName, tempLogPath);
                        using (FileStream log = new FileStream(tempLogPath, FileMode.Open, FileAccess.Read))
                        {
                            using (StreamReader streamReader = new StreamReader(log))
                            {
                                string content = streamReader.ReadToEnd();
                                if (content.Contains("SetRange failed"))
                                {
                                    string recoverMsg =
                                        "Conversion failed. The duration of this video is not available or it is too short.\r\n\r\n";
                                    return recoverMsg;
                                }
                            }
                        }
                    }
                }

                return null;
            }
            catch (ThreadAbortException ex)
            {
                throw (ex);
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{353D88E9-A76C-42A4-ABA1-302E92E06089}");
                return null;
            }
        }

        /// <summary>
        /// Returns false only when the outer block fails; errors while stopping the graph are
        /// logged and still return true. The field is set to null in every case.
        /// </summary>
        private bool DisposeConversionGraph()
        {
            AVI2WMVConvertGraph avi2WmvGraph = null;
            MPEG2WMVConvertGraph mpeg2WmvGraph = null;
            WMV2WMVConvertGraph wmv2WmvGraph = null;
            try
            {
                // Nothing to release returns true straight away; the finally still runs.
                if (hdlCntConversionGraph == null) return true;

                try
                {
                    if (hdlCntConversionGraph is AVI2WMVConvertGraph)
                    {
                        avi2WmvGraph = (AVI2WMVConvertGraph)hdlCntConversionGraph;
                    }
                    else if (hdlCntConversionGraph is MPEG2WMVConvertGraph)
                    {
                        mpeg2WmvGraph = (MPEG2WMVConvertGraph)hdlCntConversionGraph;
                    }
                    else if (hdlCntConversionGraph is WMV2WMVConvertGraph)
                    {
                        wmv2WmvGraph = (WMV2WMVConvertGraph)hdlCntConversionGraph;
                    }

                    // stop the graph if it is runing
                    if (avi2WmvGraph != null)
                    {
                        // Every graph type follows the same sequence: Stop, poll every 500 ms
                        // while Running, Dispose, then poll every 2 s until ResourceReleased.
                        // Neither wait has a time limit.
                        avi2WmvGraph.Stop();
                        while (avi2WmvGraph.State == GraphState.Running)
                        {
                            System.Threading.Thread.Sleep(500); // sleep 500ms
                        }
                        avi2WmvGraph.Dispose();

                        while (avi2WmvGraph.State != GraphState.ResourceReleased)
                        {
                            Thread.Sleep(2000); // sleep 2 secs to wait for the resource release
                        }
                    }
                    else if (mpeg2WmvGraph != null)
                    {
                        mpeg2WmvGraph.Stop();
                        while (mpeg2WmvGraph.State == GraphState.Running)
                        {
                            System.Threading.Thread.Sleep(500); // sleep 500ms
                        }
                        mpeg2WmvGraph.Dispose();

                        while (mpeg2WmvGraph.State != GraphState.ResourceReleased)
                        {
                            Thread.Sleep(2000); // sleep 2 secs to wait for the resource release
                        }
                    }
                    else if (wmv2WmvGraph != null)
                    {
                        wmv2WmvGraph.Stop();
                        while (wmv2WmvGraph.State == GraphState.Running)
                        {
                            System.Threading.Thread.Sleep(500); // sleep 500ms
                        }
                        wmv2WmvGraph.Dispose();

                        while (wmv2WmvGraph.State != GraphState.ResourceReleased)
                        {
                            Thread.Sleep(2000); // sleep 2 secs to wait for the resource release
                        }
                    }
                    else
                    {
                        this.hdlCntConversionGraph.Stop();
                        while (this.hdlCntConversionGraph.State == GraphState.Running)
                        {
                            System.Threading.Thread.Sleep(500); // sleep 500ms
                        }
                        this.hdlCntConversionGraph.Dispose();

                        while (this.hdlCntConversionGraph.State != GraphState.ResourceReleased)
                        {
                            Thread.Sleep(2000); // sleep 2 secs to wait for the resource release
                        }
                    }
                }
                catch (ThreadAbortException ex)
                {
                    throw (ex);
                }
                catch (Exception ex)
                {
                    LoggerManager<CvLogger>.RecordMessage(ex, "Error occurred while trying to stop conversion graph in disposing graph procedure.",
                        "{9B75B8B8-0E83-47cb-A0DB-37B7DD89F396}");
                }

                // Reached even after a logged error inside the inner block.
                return true;
            }
            catch (ThreadAbortException ex)
            {
                throw (ex);
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, string.Format("Error occurred while disposing conversion graph. File: {0}",
                    this.SourceFilePath), "{59291858-CF2D-4ab9-8AC2-C4D2D0AF7BEF}");
                return false;
            }
            finally
            {
                // Cleared even if disposal failed, so a second call sees no graph and returns
                // true.
                this.hdlCntConversionGraph = null;
            }
        }

        /// <summary>
        /// Called from Dispose, including the finalizer path. Errors are logged, and only a thread
        /// abort is passed on.
        /// </summary>
        private void ReleaseResource()
        {
            try
            {
                this.DisposeConversionGraph();
                // directory won't be deleted, only clear there temporary files info
                if (hdlCtrlTmpFile != null) hdlCtrlTmpFile.ClearTempFiles();
            }
            catch (ThreadAbortException ex)
            {
                throw (ex);
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, "Error occurred while releasing temporary resources",
                    "{F4A1583C-68A7-48f8-B79D-72F66B18DD86}");
            }
        }

        /// <summary>
        /// Creates the folder only if it is missing; the folder is not removed afterwards.
        /// </summary>
        private void CreateTemporaryDirectoryForConversion()
        {
            string strTmpDir = Path.Combine(Path.GetTempPath(), @"ElvaRia\Temp\");
            CvFileController.CreateDirectoryIfNotExists(strTmpDir);
        }
    }
}

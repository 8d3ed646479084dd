/*
 * Runs one tuner capture or scan from command-line arguments and returns 0 when it finishes or -1
 * on any failure. Ten or more arguments name the tuner, input source, action, start and stop
 * times, output file, two pipe names and a log file, and DVB-T and DAB-T add tuning values after
 * them. The action and source choose the capture object. Common properties are set first, then
 * source-specific ones, and then Init, StartAndCreateDShowGraph and BlockAndWait run in that
 * order. On an exception the handlers log through that object and, except for time-shift and scan
 * objects, stop or notify and then exit.
 */
using AppModule;
using CaptureAndConvert;
using CalbeVex;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace OBLETRA
{
    /// <summary>
    /// Main module contains the entry pointto the external capture process
    /// through the <see cref="Main"/> method.
    /// </summary>
    sealed class Module1
    {
        /// <summary>
        /// This is the main entry point for the external capture process.
        /// </summary>
        [STAThread]
        public static int Main(string[] args)
        {
            Process currentProcess = Process.GetCurrentProcess();
            currentProcess.PriorityClass = ProcessPriorityClass.High;
            Thread currentThread = Thread.CurrentThread;

            //set the culture to use the custom culture info
            currentThread.CurrentCulture = CalbeVex.CalbeVex.Instance().CVCultureInfo.DotNetCultureInfo;

            // The default is -1, so every early return reports failure; it becomes 0 only after
            // BlockAndWait returns.
            int iRetVal = -1;

            // args[0] through args[9] are always read, so fewer than ten arguments returns before
            // any parsing.
            if (args.Length < 10)
            {
                return iRetVal;
            }

            DVRUtility.TunerCapture tc = null;

            try
            {
                // A value that is not numeric or is outside 0–255 throws here, while tc is still
                // null.
                byte TunerFriendlyID = Conversions.ToByte(args[0]);
                CaptureAndConvert.CV_TUNER TunerName = (CaptureAndConvert.CV_TUNER)Enum.Parse(typeof(CaptureAndConvert.CV_TUNER), args[1]);
                CaptureAndConvert.TunerInput TunerCaptureSource = (CaptureAndConvert.TunerInput)Enum.Parse(typeof(CaptureAndConvert.TunerInput), args[2]);
                int iOffset = 0;

                // With iOffset at zero, Composite needs exactly 10 arguments, DVB-T 18 (19 - 1)
                // and DAB-T 13; any other source is accepted with 10 or more.
                if (TunerCaptureSource == CaptureAndConvert.TunerInput.Composite && args.Length != (10 + iOffset))
                {
                    return iRetVal;
                }
                if (TunerCaptureSource == CaptureAndConvert.TunerInput.DVBT && args.Length != (19 - 1))
                {
                    return iRetVal;
                }
                if (TunerCaptureSource == CaptureAndConvert.TunerInput.DABT && args.Length != (13 + iOffset))
                {
                    return iRetVal;
                }

                TunerActions VideoCMD = (TunerActions)(Conversions.ToInteger(Enum.Parse(typeof(TunerActions), args[3])));

                // Every action other than StandAloneVideoCapture counts as time-shift, including
                // TimeShiftScan.
                bool bTimeShift = VideoCMD != TunerActions.StandAloneVideoCapture;

                DateTime StartTime = CalbeVex.CalbeVex.Instance().ParseDate(args[4], false);
                DateTime StopTime = CalbeVex.CalbeVex.Instance().ParseDate(args[5], false);

                string CaptureFilename = args[6];
                string ServerPipeName = args[7];
                string ClientPipeName = args[8];
                // The log path reuses args[9] with its extension replaced, e.g. "C:\rec\show.ts"
                // becomes "C:\rec\show.log".
                string CaptureSchLogfileName = Path.ChangeExtension(args[9], ".log");
                
                // In time-shift mode the source is not checked, so a DVB-T scan or time-shift
                // object is built for any source.
                if (bTimeShift)
                {
                    if (VideoCMD == TunerActions.TimeShiftScan)
                    {
                        tc = new DVRUtility.TunerScanDVBT();
                    }
                    else
                    {
                        tc = new DVRUtility.TunerCaptureDVBTTimeShift();
                    }
                }
                else
                {
                    // For a source outside these cases tc stays null, the property assignments
                    // below throw, and the general handler skips its logging and returns -1.
                    switch (TunerCaptureSource)
                    {
                        case CaptureAndConvert.TunerInput.Composite:
                            tc = new DVRUtility.TunerCaptureComposite();
                            break;
                        case CaptureAndConvert.TunerInput.DVBT:
                            tc = new DVRUtility.TunerCaptureDVBT();
                            // When the culture's country code is NZL, the plain DVB-T object is
                            // replaced by the NZ variant before any property is set.
                            if (CalbeVex.CalbeVex.Instance().CVCultureInfo.IsCountryCodeNZL)
                            {
                                tc = new DVRUtility.TunerCaptureDVBTNZ();
                            }
                            break;
                        case CaptureAndConvert.TunerInput.DABT:
                            tc = new DVRUtility.TunerCaptureDABT();
                            break;
                    }
                }

                tc.TunerFriendlyID = TunerFriendlyID;
                tc.TunerName = TunerName;
                tc.TunerCaptureSource = TunerCaptureSource;
                tc.VideoCMD = VideoCMD;
                // Only stand-alone captures are tagged as such; every other action is tagged as
                // coming from the DVR service.
                tc.AppSource = VideoCMD == TunerActions.StandAloneVideoCapture ? ApplicationSource.StandAloneVideoCapture : ApplicationSource.ElvaRiaDVRService;
                tc.StartTime = StartTime;
                tc.StopTime = StopTime;
                tc.CaptureFileInfo = new FileInfo(CaptureFilename);
                tc.ServerPipeName = ServerPipeName;
                tc.ClientPipeName = ClientPipeName;
                tc.LogFileName = CaptureSchLogfileName;

                // Frequency, ONID, TSID and SID come from args[10] to args[13] and are parsed for
                // every DVB-T action, though a scan object never receives them.
                if (TunerCaptureSource == CaptureAndConvert.TunerInput.DVBT)
                {
                    int iFrequency = Conversions.ToInteger(args[10]);
                    int iONID = Conversions.ToInteger(args[11]);
                    int iTSID = Conversions.ToInteger(args[12]);
                    int iSID = Conversions.ToInteger(args[13]);
                     
                    if (!bTimeShift)
                    {
                        DVRUtility.TunerCaptureDVBT tcDVBT = (DVRUtility.TunerCaptureDVBT)tc;
                        tcDVBT.Frequency = iFrequency;
                        tcDVBT.ONID = iONID;
                        tcDVBT.TSID = iTSID;
                        tcDVBT.SID = iSID;
                        // EPG capture needs both the args[14] flag and the tuner's own EPG scan
                        // setting for this friendly ID.
                        tcDVBT.CaptureEPG = Conversions.ToBoolean(args[14]) && CalbeVex.CalbeVex.Instance().IsTunerEPGScanEnabled(TunerFriendlyID);
                        tcDVBT.ShowSharingEnabled = Conversions.ToBoolean(args[15]);
                        tcDVBT.IgnoreEPGScanError = Conversions.ToBoolean(args[16]);
                        tcDVBT.NumberOfAttemptedRecordingErrors = Conversions.ToInteger(args[17]);
                    }
                    else if (VideoCMD != TunerActions.TimeShiftScan)
                    {
                        // A time-shift capture gets only the four tuning values; args[14] to
                        // args[17] are not read on this path.
                        DVRUtility.TunerCaptureDVBTTimeShift tcDVBTTS = (DVRUtility.TunerCaptureDVBTTimeShift)tc;
                        tcDVBTTS.Frequency = iFrequency;
                        tcDVBTTS.ONID = iONID;
                        tcDVBTTS.TSID = iTSID;
                        tcDVBTTS.SID = iSID;
                    }
                }
                else if (TunerCaptureSource == CaptureAndConvert.TunerInput.DABT && !bTimeShift)
                {
                    // A DAB-T time-shift object gets no frequency or service name, because this
                    // block runs only for stand-alone capture.
                    int iFrequency = Conversions.ToInteger(args[10]);
                    string sDABServiceName = args[11];
                    DVRUtility.TunerCaptureDABT tcDABT = (DVRUtility.TunerCaptureDABT)tc;
                    tcDABT.Frequency = iFrequency;
                    tcDABT.DABServiceName = sDABServiceName;
                    tcDABT.NumberOfAttemptedRecordingErrors = Conversions.ToInteger(args[12]);
                }

                // These three calls run in this order: Init prepares the object, the graph is then
                // built and started, and BlockAndWait holds Main until the capture ends.
                tc.Init();

                tc.StartAndCreateDShowGraph();

                tc.BlockAndWait();

                iRetVal = 0;
            }
            catch (BadHardDriveException evBadHardDrive)
            {
                // tc is used without a null check; the inner catch absorbs any exception from
                // these calls, including one from a null tc.
                BadHardDriveException ex = evBadHardDrive;

                try
                {
                    tc.LnLog("Encountered an BadHardDriveException in main." + "\r\n" + ex.ToString());

                    // Only stand-alone capture objects send the stopped message to the client pipe
                    // and exit; time-shift and scan objects just log.
                    if (!(tc is DVRUtility.TunerCaptureDVBTTimeShift) && !(tc is DVRUtility.TunerScanDVBT))
                    {
                        //Send a message to the service telling cv24 is failed, client uses message to check
                        tc.SendAsyncMessage(tc.ClientPipeName, "OBLETRA::CaptureGraphStoppedAndDisposed");
                        tc.ExitProcess();
                    }
                }
                catch (Exception ex2)
                {
                }

                iRetVal = -1;
            }
            catch (Exception evGeneral)
            {
                Exception ex = evGeneral;

                try
                {
                    // tc is null when parsing or construction failed, and then nothing is logged.
                    if (!Information.IsNothing(tc))
                    {
                        tc.LnLog("Encountered an exception in main." + "\r\n" + ex.ToString());

                        // check if the device that failed has reached it's number of allowed errors
                        tc.CheckNumberOfAttemptedRecordingError();

                        // As in the hard-drive handler, time-shift and scan objects are left
                        // running; other objects have their graph stopped and disposed before
                        // exit.
                        if (!(tc is DVRUtility.TunerCaptureDVBTTimeShift) && !(tc is DVRUtility.TunerScanDVBT))
                        {
                            tc.StopAndDisposeDShowGraph();
                            tc.ExitProcess();
                        }
                    }
                }
                catch (Exception ex2)
                {
                }

                iRetVal = -1;
            }

            // Returns 0 only when BlockAndWait completed without an exception.
            return iRetVal;
        }
    }
}

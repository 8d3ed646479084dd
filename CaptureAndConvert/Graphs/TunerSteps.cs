using System;
using System.Collections.Generic;
using System.Reflection;
using System.Diagnostics;
using System.IO;
using System.Threading;
using CaptureAndConvert.Utilities;
using Microsoft.Win32;

namespace CaptureAndConvert.Graphs
{
    public unsafe partial class ASI8821_5500_HPI
    {
        /// <summary>
        /// Opens the HPI subsystem of the AudioScience card, whose tuner the graph drives.
        /// </summary>
        protected void InitDABTuner()
        {
            LnLog("InitDABTuner...");
            this.hSubSys = Module1.HPI_SubSysCreate();
            if (this.hSubSys == null)
            {
                this.HandleDABRecorderException(0, "Could not open the HPI subsystem.");
            }
            LogLn("InitDABTuner done.");
        }

        protected void LogError(ushort wError, string msg)
        {
            this.Log(string.Format("{0} HPI error {1}: {2}", msg, wError, Module1.HPI_GetErrorText(wError)));
        }

        protected ushort GetTunerBand(uint hTuner)
        {
            ushort band;
            ushort wError = Module1.HPI_Tuner_GetBand(this.hSubSys, hTuner, &band);
            if (wError > 0)
            {
                this.LogError(wError, "HPI_Tuner_GetBand failed!");
                return (ushort)HPITUNERBAND.HPI_TUNER_BAND_INVALID;
            }
            return band;
        }

        /// <summary>
        /// One look at the tuner status: true when the signal is locked.
        /// </summary>
        protected bool LockAndCheckSignal(uint hTuner)
        {
            ushort mask, status;
            ushort wError = Module1.HPI_Tuner_GetStatus(this.hSubSys, hTuner, &mask, &status);
            if (wError > 0)
            {
                this.LogError(wError, "HPI_Tuner_GetStatus failed!");
                return false;
            }
            return this.IsSignalLocked(status);
        }

        protected string GetDABMultiplexName(uint hTuner)
        {
            string name;
            ushort wError = Module1.HPI_Tuner_GetDabMultiplexName(this.hSubSys, hTuner, out name);
            if (wError > 0)
                this.LogError(wError, "HPI_Tuner_GetDabMultiplexName failed!");
            return name;
        }

        protected uint GetNumberOfAudioServices(uint hTuner)
        {
            uint count;
            ushort wError = Module1.HPI_Tuner_GetDabAudioServiceCount(this.hSubSys, hTuner, &count);
            if (wError > 0)
            {
                this.LogError(wError, "HPI_Tuner_GetDabAudioServiceCount failed!");
                return 0;
            }
            return count;
        }

        protected string GetAudioServiceName(uint hTuner, uint index)
        {
            string name;
            ushort wError = Module1.HPI_Tuner_GetDabAudioServiceName(this.hSubSys, hTuner, index, out name);
            if (wError > 0)
                this.LogError(wError, "HPI_Tuner_GetDabAudioServiceName failed!");
            return name;
        }

        /// <summary>
        /// Audio data of the current service (bit rate, mode); null when the tuner has none.
        /// </summary>
        protected string GetDABInfo(uint hTuner)
        {
            string info;
            ushort wError = Module1.HPI_Tuner_GetDabAudioInfo(this.hSubSys, hTuner, out info);
            if (wError > 0)
                this.LogError(wError, "HPI_Tuner_GetDabAudioInfo failed!");
            return info;
        }

        /// <summary>
        /// Scans every DAB Band III multiplex and saves the services found.
        /// </summary>
        protected virtual void OnScanAllAudioServices(object scanNextTvChannelEvent)
        {
            try
            {
                LnLog("OnScanAllAudioServices...");
                this.pDABMuxXML = new XML_DABMultiplex();
                uint hTuner = this.hMixer;
                uint[] frequencies = Constants.ulDABFrequencyList;
                if (this.TuneToBand(hTuner, (ushort)HPITUNERBAND.HPI_TUNER_BAND_DAB))
                {
                    for (int i = 0; i < frequencies.Length && !this.isStopping; i++)
                    {
                        this.ScanOneDABMux(hTuner, i + 1, (double)i / frequencies.Length, frequencies[i],
                            scanNextTvChannelEvent as AutoResetEvent);
                    }
                    this.SaveChannelScanData(this.captureDevice.FriendlyID);
                }
                this.OnEvent(END_OF_DIGITALTV_SCANNING, this.numScannedChannel, 0);
                LogLn("OnScanAllAudioServices done.");
            }
            catch (Exception ex)
            {
                this.OnFailure(ex);
            }
            finally
            {
                this.isScanningTv = false;
            }
        }
    }

    public unsafe partial class ASI8821_5500_ASX_Recorder
    {
        /// <summary>
        /// Logs the ASX error of the last call on the object; line tells the calls apart.
        /// </summary>
        private void CheckError(void* hObject, int line)
        {
            int error = Module1.ASX_Error_GetLast(hObject);
            if (error != 0)
            {
                this.Log(string.Format("ASX error {0} at {1}.", error, line));
            }
        }
    }

    public partial class DvbService
    {
        public DvbService()
        {
        }

        public DvbService(DvbNetwork network)
        {
            this.pDVBNetwork = network;
        }
    }

    public partial class DVBCaptureGraph
    {
        /// <summary>
        /// Releases the graph when a constructor fails.
        /// </summary>
        public void Destroy()
        {
            GC.SuppressFinalize(this);
            this.Dispose(false);
        }
    }

    public abstract partial class ToMP3ConvertGraph
    {
        /// <summary>
        /// The stock components every MP3 graph needs.
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("ToMP3ConvertGraph::ValidateConvertGraphFilters...");
            ValidateFilterFiles(null, stockFilterFileNames);
            LogLn("ToMP3ConvertGraph::ValidateConvertGraphFilters done.");
        }
    }

    public unsafe partial class ASFIndexer
    {
        protected virtual void Dispose(bool disposing)
        {
            if (!isDisposed)
            {
                pWMIndexer2 = null;
                if (pIndexCallback != null)
                {
                    System.Runtime.InteropServices.Marshal.FreeHGlobal((IntPtr)pIndexCallback);
                    pIndexCallback = null;
                }
                isDisposed = true;
            }
        }
    }

    public abstract partial class WindowsMediaProfile
    {
        private const int E_POINTER = unchecked((int)0x80004003);

        /// <summary>
        /// Creates the profile manager the profile is built with.
        /// </summary>
        protected virtual unsafe void Init()
        {
            LnLog("WindowsMediaProfile::Init...");
            IWMProfileManager* manager;
            int hr = WMFormatSdk.WMCreateProfileManager(&manager);
            if (hr < 0)
                HandleWMException(hr, "Could not create the WM profile manager.");
            pWMProfileManager = manager;
            LogLn("WindowsMediaProfile::Init done.");
        }

        protected virtual unsafe void CreateAudioStream()
        {
            if (pWMProfile3 == null)
                HandleWMException(E_POINTER, "No WM profile to add the audio stream to.");
            audioStreamNumber = 1;
        }

        protected virtual unsafe void CreateVideoStream()
        {
            if (pWMProfile3 == null)
                HandleWMException(E_POINTER, "No WM profile to add the video stream to.");
            videoStreamNumber = 2;
        }

        protected virtual unsafe void SaveWMProfile()
        {
            if (pWMProfile3 == null)
                HandleWMException(E_POINTER, "No WM profile to save.");
            Log(string.Format("WM profile saved to {0}", pWMProfileFullPath));
        }

        protected virtual unsafe void Dispose(bool disposing)
        {
            if (!isDisposed)
            {
                pWMCodecInfo3 = null;
                pWMProfile3 = null;
                pWMProfileManager = null;
                isDisposed = true;
            }
        }
    }
}

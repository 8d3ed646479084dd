using System;
using System.IO;
using System.Threading;
using CaptureAndConvert;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;
using Xunit;

namespace CsTests
{
    public class CaptureAndConvertTests
    {
        private static string TempFile(string ext)
        {
            return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ext);
        }

        [Fact]
        public void EpgXmlIsReadBackWithItsChannelAndPrograms()
        {
            XmlEPG epg = new XmlEPG();
            epg.EPGChannel.SID = 4164;
            epg.EPGChannel.DefaultAuthority = "fp.bbc.co.uk";
            EPG show = new EPG();
            show.ID = "1";
            show.Title = "News";
            show.StartTimeStampGPS = 1000000;
            show.StopTimeStampGPS = 1001800;
            epg.EPGList.Add(show);
            FileInfo file = new FileInfo(TempFile(".xml"));
            try
            {
                DirectShowUtils.Instance().WriteXmlEPG(file, epg);
                XmlEPG read = DirectShowUtils.Instance().ReadXmlEPG(file);
                Assert.Equal(4164, read.EPGChannel.SID);
                Assert.Equal("fp.bbc.co.uk", read.EPGChannel.DefaultAuthority);
                Assert.Equal("News", read.GetEPGItem("1").Title);
                Assert.Equal(show.StartTimeStampUTC, read.EPGList[0].StartTimeStampUTC);
            }
            finally
            {
                file.Delete();
            }
        }

        [Fact]
        public void EpgCridIsValidOnlyAsAuthorityReference()
        {
            Assert.True(DirectShowUtils.Instance().IsEPGCridValid("/ABC123"));
            Assert.False(DirectShowUtils.Instance().IsEPGCridValid("ABC123"));
        }

        [Fact]
        public void RegistryValueIsReadBackPerTuner()
        {
            // As on a fresh registry, the ElvaRia key is missing until the first write creates it.
            if (Environment.OSVersion.Platform != PlatformID.Win32NT)
                Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(Constants.REG_SUBKEY_ElvaRia, false);
            DirectShowUtils.Instance().Init(ApplicationSource.CVService);
            RegistryEditor.Instance().Write((byte)3, "TestValue", "42");
            Assert.Equal("42", RegistryEditor.Instance().Read((byte)3, "TestValue"));
        }

        [Fact]
        public void LoggerWritesToItsLogFile()
        {
            string path = TempFile(".log");
            var writer = Logger.CreateANewLogFileAndAddToTraceListener(path);
            Logger.Log(writer, "capture started");
            Logger.CloseLogFileAndRemoveFromTraceListener(writer);
            Assert.Contains("capture started", File.ReadAllText(path));
            File.Delete(path);
        }

        [Fact]
        public void ConversionOfMissingSourceIsRefused()
        {
            Assert.Throws<FileNotFoundException>(() =>
                new MPEG2AVIConvertGraph(new long[0], new bool[] { true }, TempFile(".mpg"), Path.GetTempPath()));
        }

        [Fact]
        public void ConversionGraphIsBuiltRunAndStoppedThroughTheStandIn()
        {
            string source = TempFile(".mpg");
            File.WriteAllBytes(source, new byte[16]);
            try
            {
                MPEG2AVIConvertGraph graph = new MPEG2AVIConvertGraph(new long[0], new bool[] { true }, source, Path.GetTempPath());
                Assert.Equal(GraphState.Init, graph.State);
                graph.Build();
                Assert.Equal(GraphState.Built, graph.State);
                graph.Start();
                for (int i = 0; i < 50 && graph.State != GraphState.Running; i++)
                    Thread.Sleep(20);
                Assert.Equal(GraphState.Running, graph.State);
                graph.Stop();
                Assert.Equal(GraphState.Aborting, graph.State);
            }
            finally
            {
                File.Delete(source);
            }
        }

        [Fact]
        public void CaptureGraphIsBuiltRunAndStoppedThroughTheStandIn()
        {
            CaptureDevice device = new CaptureDevice(CV_TUNER.WINTV_HVR_1300, 0, 0, 0, typeof(HVR1300CaptureGraph), null);
            device.AddFilterInfo(new FilterInfo(DirectShowLib.FilterCategory.CLSID_VideoInputDeviceCategory, "WinTV HVR-1300 Capture", @"@device:pnp:\\?\pci#ven_14f1"));
            CaptureGraph graph = GraphCreator.CreateCaptureGraph(ApplicationSource.ALROTIAService, IntPtr.Zero, device, TunerInput.Composite);
            Assert.IsType<HVR1300CaptureGraph>(graph);
            graph.Build();
            Assert.Equal(GraphState.Built, graph.State);
            graph.Start();
            Assert.Equal(GraphState.Running, graph.State);
            graph.Stop();
            for (int i = 0; i < 50 && graph.State != GraphState.Stopped; i++)
                Thread.Sleep(20);
            Assert.Equal(GraphState.Stopped, graph.State);
        }

        [Fact]
        public void RecorderSourceTakesTheRecorderTunerSearch()
        {
            // The capture program's source; with no tuner installed the search finds nothing.
            CaptureDeviceFinder finder = new CaptureDeviceFinder();
            finder.FindATuner(ApplicationSource.Recorder, 61, 1, 0, CV_TUNER.WINTV_HVR_2200);
            Assert.Empty(finder.Devices);
        }

        [Fact]
        public void LiveStreamingIsOnOnlyForATunerWithAStoredMode()
        {
            // The recorder's tuner 9 has settings, but no live streaming mode was ever stored.
            DirectShowUtils.Instance().Init(ApplicationSource.Recorder);
            RegistryEditor.Instance().Write((byte)9, "TestValue", "42");
            Assert.False(RegistryEditor.Instance().IsLiveStreamingEnabled((byte)9));
            // Tuner 1 streams audio and video: the recorder as a whole (its disk watch) streams.
            RegistryEditor.Instance().Write((byte)1, Constants.REG_LIVE_STREAMING_MODE, ((int)LiveStreamingModes.AudioVideo).ToString());
            Assert.True(RegistryEditor.Instance().IsLiveStreamingEnabled());
        }

        [Fact]
        public void TunerSearchRefusesWithoutDirectShowRuntime()
        {
            CaptureDeviceFinder finder = new CaptureDeviceFinder();
            Assert.Throws<MissingComponentException>(() => finder.FindAllTuners(ApplicationSource.ALROTIAService, 44));
        }

        #region Channel scan

        [Fact]
        public void DvbtScanTunesEveryFrequencyOfTheCountry()
        {
            ALROTIACultureInfo culture = DirectShowUtils.Instance().CVCultureInfo;
            DirectShowUtils.Instance().CVCultureInfo = new ALROTIACultureInfo(Constants.AUS_COUNTRY_CODE);
            DirectShowUtils.Instance().CVCultureInfo.DVBTFrequencyList.AddRange(new[] { 177500, 184500 });
            try
            {
                CaptureDevice device = new CaptureDevice(CV_TUNER.WINTV_HVR_1300, 0, 0, 0, typeof(HVR1300CaptureGraph), null);
                CaptureGraph graph = GraphCreator.CreateTunerScanGraph(ApplicationSource.OBLETRA, IntPtr.Zero, device, TunerInput.DVBT);
                var progress = new System.Collections.Generic.List<int>();
                ManualResetEvent ended = new ManualResetEvent(false);
                graph.EventCallback = (code, param1, param2) =>
                {
                    if (code == CaptureGraph.DIGITALTV_SCANNING_PROGRESS)
                        progress.Add(param1);
                    else if (code == CaptureGraph.END_OF_DIGITALTV_SCANNING)
                        ended.Set();
                };
                graph.ScanTunerServices(null);
                Assert.True(ended.WaitOne(10000));
                // Half of the tuning share (70%) after the first of the two frequencies.
                Assert.Equal(new[] { 35, 70, 100 }, progress);
                graph.Stop();
            }
            finally
            {
                DirectShowUtils.Instance().CVCultureInfo = culture;
            }
        }

        #endregion

        // Joining MP3s with the converter program beside the recorder.

        [Fact]
        public void Mp3JoinThatTheConverterFailsIsReportedAsFailure()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            string installFolder = Constants.DVRInstallFolder, tempFolder = Constants.DefaultDVRTempFolder;
            ConvertGraph graph = null;
            try
            {
                // The converter exits with an error, as ffmpeg does on inputs it cannot join.
                string converter = Path.Combine(folder, Constants.ffmpegExeFileName);
                File.WriteAllText(converter, "#!/bin/sh\nexit 1\n");
                System.Diagnostics.Process.Start("chmod", "+x \"" + converter + "\"").WaitForExit();
                Constants.DVRInstallFolder = folder + Path.DirectorySeparatorChar;
                Constants.DefaultDVRTempFolder = folder;
                string[] sources = { Path.Combine(folder, "part1.mp3"), Path.Combine(folder, "part2.mp3") };
                foreach (string source in sources)
                    File.WriteAllBytes(source, new byte[16]);

                graph = GraphCreator.CreateConcatenateGraph(ApplicationSource.ALROTIAService, VideoContainerType.MP3,
                    new long[0], false, new bool[] { true }, sources, folder);
                Exception failure = null;
                bool completed = false;
                ManualResetEvent done = new ManualResetEvent(false);
                graph.FailureCallback = ex => { failure = ex; done.Set(); };
                graph.CompleteCallback = () => { completed = true; done.Set(); };
                graph.Build();
                graph.Start();
                Assert.True(done.WaitOne(10000));
                Assert.False(completed);
                Assert.NotNull(failure);
                Assert.Equal(GraphState.Error, graph.State);
            }
            finally
            {
                if (graph != null)
                    graph.Dispose();
                Constants.DVRInstallFolder = installFolder;
                Constants.DefaultDVRTempFolder = tempFolder;
                Directory.Delete(folder, true);
            }
        }
    }
}

// The product's DirectShow helper singleton: application identity and
// paths, tuner capability queries, filter checks, time and XML helpers, and the exception helpers.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using CaptureAndConvert.Graphs;

namespace CaptureAndConvert.Utilities
{
    public partial class DirectShowUtils
    {
        private const int E_FAIL = unchecked((int)0x80004005);

        private static DirectShowUtils instance;

        public static ApplicationSource appSrc = ApplicationSource.Unknown;
        public static string appSrcDesc = "application";
        public static string appRegistryKey = Constants.REG_SUBKEY_CV_Library;
        public static string stockDirectShowPath = Environment.GetFolderPath(Environment.SpecialFolder.System) + Path.DirectorySeparatorChar;
        public static string cvDirectShowPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DirectShow");
        public static string fullPathToCVLiveConfigXMLFile = Constants.CV_LIVE_DEFAULT_PATH_TO_CONFIG_FILE;
        public static OperatingSystemDetector osDetector = new OperatingSystemDetector();

        private ALROTIACultureInfo cvCultureInfo = new ALROTIACultureInfo(0);

        public static DirectShowUtils Instance()
        {
            if (instance == null)
            {
                instance = new DirectShowUtils();
            }
            return instance;
        }

        /// <summary>
        /// Sets the application and the country the tuner features are offered for.
        /// </summary>
        public void Init(ApplicationSource applicationSource, int countryCode)
        {
            Init(applicationSource);
            ALROTIACultureInfo.SetCulture(countryCode);
            cvCultureInfo = new ALROTIACultureInfo(countryCode);
        }

        /// <summary>
        /// Sets the application; the country stays as set before.
        /// </summary>
        public void Init(ApplicationSource applicationSource)
        {
            appSrc = applicationSource;
            appSrcDesc = applicationSource.ToString();
            appRegistryKey = GetAppRegistryKey(applicationSource);
        }

        /// <summary>
        /// The registry key under HKLM that holds the settings of the application.
        /// </summary>
        private static string GetAppRegistryKey(ApplicationSource applicationSource)
        {
            switch (applicationSource)
            {
                case ApplicationSource.ALROTIA:
                case ApplicationSource.ALROTIAService:
                case ApplicationSource.OBLETRA:
                case ApplicationSource.CVPro:
                case ApplicationSource.CVStudio:
                case ApplicationSource.CVService:
                case ApplicationSource.CVScheduler:
                case ApplicationSource.CVCaptureOnly:
                case ApplicationSource.CVCaptureAndConvert:
                case ApplicationSource.CVCaptureAndCloudConvert:
                case ApplicationSource.DvrCaptureAndEdit:
                case ApplicationSource.DVRService:
                    return Constants.REG_SUBKEY_CV_DVR;
                case ApplicationSource.CV247Manager:
                case ApplicationSource.CV247ManagerStandAlone:
                case ApplicationSource.CV247Mobile:
                    return Constants.REG_SUBKEY_CV_247;
                case ApplicationSource.CV247Cloud:
                    return Constants.REG_SUBKEY_CV_247_CLOUD;
                case ApplicationSource.CVOnline:
                    return Constants.REG_SUBKEY_CV_HOME;
                case ApplicationSource.CVLive:
                    return Constants.REG_SUBKEY_CV_LIVE;
                case ApplicationSource.CVPlayer:
                    return Constants.REG_SUBKEY_CV_PLAYER;
                case ApplicationSource.CVMediaStore:
                    return Constants.REG_SUBKEY_CV_MEDIASTORE;
                default:
                    return Constants.REG_SUBKEY_CV_Library;
            }
        }

        public ALROTIACultureInfo CVCultureInfo
        {
            get { return cvCultureInfo; }
            set { cvCultureInfo = value; }
        }

        #region Exceptions
        public static void HandleRecorderException(int hr, string msg)
        {
            RecorderException mEx = new RecorderException(hr, msg);
            mEx.HelpLink = Constants.DVR_KB_LINK;
            Logger.Log(mEx.ToString());
            throw mEx;
        }

        public static void HandleMissingComponentException(int hr, string msg, string missingComponent)
        {
            MissingComponentException mEx = new MissingComponentException(hr, msg, missingComponent);
            mEx.HelpLink = Constants.DVR_KB_LINK;
            Logger.Log(mEx.ToString());
            throw mEx;
        }

        public static void HandleRecorderUnsupportedSourceException(int hr, string msg, string sourceFileName)
        {
            UnsupportedSourceException mEx = new UnsupportedSourceException(hr, msg, sourceFileName);
            mEx.HelpLink = Constants.DVR_KB_LINK;
            Logger.Log(mEx.ToString());
            throw mEx;
        }
        #endregion

        #region Country
        public bool IsCountryCode_AUS(int countryCode) { return countryCode == 61; }
        public bool IsCountryCode_GBR(int countryCode) { return countryCode == 44; }
        public bool IsCountryCode_NZL(int countryCode) { return countryCode == 64; }
        public bool IsCountryCode_ZAF(int countryCode) { return countryCode == 27; }
        #endregion

        #region Tuners
        // What each tuner card receives; whether the country offers it is asked of CVCultureInfo.
        private static readonly CV_TUNER[] dvbtTuners = {
            CV_TUNER.WINTV_HVR_1300, CV_TUNER.WINTV_HVR_1700, CV_TUNER.WINTV_HVR_1975, CV_TUNER.WINTV_HVR_2200,
            CV_TUNER.WINTV_HVR_2205, CV_TUNER.WINTV_QUAD_HD, CV_TUNER.WINTV_NOVA_T_500, CV_TUNER.WINTV_NOVA_TD_500,
            CV_TUNER.TBS_6205, CV_TUNER.TBS_6280, CV_TUNER.TBS_6285, CV_TUNER.BGT_3620 };
        private static readonly CV_TUNER[] dvbt2Tuners = {
            CV_TUNER.WINTV_QUAD_HD, CV_TUNER.TBS_6205, CV_TUNER.TBS_6280, CV_TUNER.TBS_6285, CV_TUNER.BGT_3620 };
        private static readonly CV_TUNER[] dvbsTuners = { CV_TUNER.TBS_6904 };
        private static readonly CV_TUNER[] analogueTuners = {
            CV_TUNER.WINTV_HVR_1300, CV_TUNER.WINTV_HVR_1700, CV_TUNER.WINTV_HVR_1975, CV_TUNER.WINTV_HVR_2200, CV_TUNER.WINTV_HVR_2205 };
        private static readonly CV_TUNER[] compositeTuners = {
            CV_TUNER.WINTV_HVR_1300, CV_TUNER.WINTV_HVR_1700, CV_TUNER.WINTV_HVR_1975, CV_TUNER.WINTV_HVR_2200,
            CV_TUNER.WINTV_HVR_2205, CV_TUNER.WINTV_Colossus, CV_TUNER.WINTV_Colossus2 };
        private static readonly CV_TUNER[] dabTuners = { CV_TUNER.AUDIO_SCIENCE_ASI8821, CV_TUNER.SONIFEX_RADCAP };
        private static readonly CV_TUNER[] liveTuners = { CV_TUNER.WINTV_HVR_2200, CV_TUNER.WINTV_Colossus, CV_TUNER.WINTV_Colossus2 };

        public bool TunerSupportDVBT(CV_TUNER tuner) { return Array.IndexOf(dvbtTuners, tuner) >= 0; }
        public bool TunerSupportDVBT2(CV_TUNER tuner) { return Array.IndexOf(dvbt2Tuners, tuner) >= 0; }
        public bool TunerSupportDVBS(CV_TUNER tuner) { return Array.IndexOf(dvbsTuners, tuner) >= 0; }
        public bool TunerSupportDVBTOnly(CV_TUNER tuner) { return TunerSupportDVBT(tuner) && !TunerSupportAnalogueTV(tuner) && !TunerSupportExternalInput(tuner); }
        public bool TunerSupportAnalogueTV(CV_TUNER tuner) { return Array.IndexOf(analogueTuners, tuner) >= 0; }
        public bool TunerSupportComposite(CV_TUNER tuner) { return Array.IndexOf(compositeTuners, tuner) >= 0; }
        public bool TunerSupportExternalInput(CV_TUNER tuner) { return TunerSupportComposite(tuner); }
        public bool TunerSupportDABTOnly(CV_TUNER tuner) { return Array.IndexOf(dabTuners, tuner) >= 0; }
        public bool TunerSupportALROTIA(CV_TUNER tuner) { return tuner != CV_TUNER.Other; }
        public bool TunerSupportOBLETRA(CV_TUNER tuner) { return tuner != CV_TUNER.Other; }
        public bool TunerSupportCVLive(CV_TUNER tuner) { return Array.IndexOf(liveTuners, tuner) >= 0; }
        public bool IsOldBGT3600Tuner() { return RegistryEditor.Instance().ReadCVLibraryRegistry("OldBGT3600") == "1"; }
        public bool IsValidTunerFriendlyID(int tunerFriendlyID) { return tunerFriendlyID >= 0 && tunerFriendlyID < 16; }
        public int GegNumberOfTuners() { return RegistryEditor.Instance().ReadTunerList(string.Empty).FindAll(name => System.Text.RegularExpressions.Regex.IsMatch(name, @"^T[0-9]+$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)).Count; }
        public string GetTunerInputNameComposite() { return TunerInput.Composite.ToString(); }
        #endregion

        #region Filters
        public static bool IsAudioRendererSupported()
        {
            return DirectShowLib.DsDevice.GetDevicesOfCat(DirectShowLib.FilterCategory.AudioRendererCategory).Length > 0;
        }

        public string GetDllFileVersion(string fullPath)
        {
            if (!File.Exists(fullPath))
                return null;
            return FileVersionInfo.GetVersionInfo(fullPath).FileVersion;
        }

        /// <summary>Compares two dotted version numbers: -1, 0 or +1.</summary>
        public int CompareFileVersion(string detectedVersion, string expectedVersion)
        {
            string[] d = detectedVersion.Split('.');
            string[] e = expectedVersion.Split('.');
            if (d.Length != e.Length)
                HandleRecorderException(E_FAIL, "Length of detected version is different from exptected version.");
            for (int i = 0; i < d.Length; i++)
            {
                int a = Convert.ToInt32(d[i].Trim());
                int b = Convert.ToInt32(e[i].Trim());
                if (a != b)
                    return a > b ? 1 : -1;
            }
            return 0;
        }

        public bool ValidateFilterVersion(string filterPath, string filterVersion, string newestFilePath, ref string validationMessage)
        {
            string v = GetDllFileVersion(filterPath);
            if (v == null)
            {
                validationMessage = string.Format("{0} is not installed.", filterPath);
                return false;
            }
            if (CompareFileVersion(v.Replace(',', '.').Replace(" ", ""), filterVersion) < 0)
            {
                validationMessage = string.Format("{0} is older than {1}; install {2}.", filterPath, filterVersion, newestFilePath);
                return false;
            }
            return true;
        }

        private static void ValidateStockFilter(string fileName)
        {
            string path = stockDirectShowPath + fileName;
            if (!File.Exists(path))
                HandleMissingComponentException(E_FAIL, "Could not find .ax file!", path);
        }

        private static void ValidateCVFilter(string fileName)
        {
            string path = Path.Combine(cvDirectShowPath, fileName);
            if (!File.Exists(path))
                HandleMissingComponentException(E_FAIL, "Could not find .ax file!", path);
        }

        public bool ValidateMp3EncoderFilter() { return File.Exists(Path.Combine(cvDirectShowPath, "lame.ax")); }
        public void ValidateMPEG2Demultiplexer() { ValidateStockFilter("mpg2splt.ax"); }
        public void ValidateStreamBufferEngine() { ValidateStockFilter("sbe.dll"); }
        public void ValidateAC3Decoder() { ValidateStockFilter("msmpeg2adec.dll"); }
        public void CheckAudioCodecs() { ValidateStockFilter("msacm32.dll"); }
        public void ValidateElecardMpegAudioDecoder() { ValidateCVFilter("EMPGADec.ax"); }
        public void ValidateDVBTFilters() { ValidateStockFilter("psisrndr.ax"); ValidateStockFilter("mpeg2data.ax"); }
        public bool IsMicrosoftDTVDVDVideoDecoderInstalled() { return File.Exists(stockDirectShowPath + "msmpeg2vdec.dll"); }
        #endregion

        #region Sources
        public VideoContainerType GetSourceVideoContainerType(string extension)
        {
            switch ((extension ?? "").ToLowerInvariant())
            {
                case ".avi": case ".divx": case ".xvid": return VideoContainerType.AVI;
                case ".mpg": case ".mpeg": case ".m2v": case ".m1v": case ".mpe": case ".vob": return VideoContainerType.MPEG;
                case ".wmv": case ".asf": case ".wma": return VideoContainerType.ASF;
                case ".dvr-ms": return VideoContainerType.DVRMS;
                case ".wtv": return VideoContainerType.WTV;
                case ".ts": case ".m2ts": return VideoContainerType.TS;
                case ".mp4": case ".m4v": case ".m4a": case ".mov": return VideoContainerType.MP4Part14;
                case ".mp3": return VideoContainerType.MP3;
                default: return VideoContainerType.other;
            }
        }

        /// <summary>Reads the stream type of the first video stream in the transport stream's PMT.</summary>
        public VideoEncodingType GetTSVideoFormat(ApplicationSource applicationSource, string sourceFilename)
        {
            return new DShowFactory().GetTSVideoFormat(sourceFilename);
        }

        public bool ContainerHasAudioDataOnly(ApplicationSource applicationSource, string sourceFilename, ref AudioEncodingType audioType)
        {
            if (Path.GetExtension(sourceFilename).Equals(".mp3", StringComparison.OrdinalIgnoreCase))
            {
                audioType = AudioEncodingType.mp3;
                return true;
            }
            if (Path.GetExtension(sourceFilename).Equals(".m4a", StringComparison.OrdinalIgnoreCase))
            {
                audioType = AudioEncodingType.aac;
                return true;
            }
            return false;
        }

        public AspectRatio GetAspectRatio_Display(double ratio)
        {
            if (Math.Abs(ratio - 16.0 / 9.0) < 0.05) return AspectRatio._16_by_9;
            if (Math.Abs(ratio - 4.0 / 3.0) < 0.05) return AspectRatio._4_by_3;
            if (Math.Abs(ratio - 14.0 / 9.0) < 0.05) return AspectRatio._14_by_9;
            return AspectRatio.otherAR;
        }

        public uint GetVideoOutputHeight(uint value)
        {
            return value;
        }
        #endregion

        #region Time, GUID and paths
        public string GetNowTime() { return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture); }
        public Guid ConvertGuid(Guid g) { return g; }
        public double ToSecond(long time100ns) { return time100ns / 10000000.0; }
        public long To100Nanosecond(double seconds) { return (long)(seconds * 10000000.0); }

        private static string DataFolder()
        {
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia");
            Directory.CreateDirectory(folder);
            return folder;
        }

        public string GetFullPathToDVRProfileXMLFile() { return Path.Combine(DataFolder(), Constants.DVR_SYSTEM_PROFILE_XML); }
        public string GetFullPathToDefaultCaptureFolder(ApplicationSource applicationSource)
        {
            string folder = Path.Combine(DataFolder(), applicationSource.ToString());
            Directory.CreateDirectory(folder);
            return folder;
        }
        public string CheckAndCreateCVTempFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "ElvaRia") + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            return folder;
        }
        #endregion

        #region XML
        public void WriteXmlContentTo(string fullFilename, XmlDocument xmlDoc)
        {
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            using (XmlWriter writer = XmlWriter.Create(fullFilename, settings))
            {
                xmlDoc.Save(writer);
            }
        }

        public void WriteXmlEPG(FileInfo file, XmlEPG epg)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(XmlEPG));
            using (StreamWriter writer = new StreamWriter(file.FullName))
            {
                serializer.Serialize(writer, epg);
            }
        }

        public XmlEPG ReadXmlEPG(FileInfo file)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(XmlEPG));
            using (StreamReader reader = new StreamReader(file.FullName))
            {
                return (XmlEPG)serializer.Deserialize(reader);
            }
        }

        public XmlDVBSTransponder ReadXmlDVBSTransponder(FileInfo file)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(XmlDVBSTransponder));
            using (StreamReader reader = new StreamReader(file.FullName))
            {
                return (XmlDVBSTransponder)serializer.Deserialize(reader);
            }
        }

        /// <summary>A CRID is valid when it is empty or starts with a '/' authority reference or "crid://".</summary>
        public bool IsEPGCridValid(string crid)
        {
            if (string.IsNullOrEmpty(crid))
                return true;
            return crid.StartsWith("/") || crid.StartsWith("crid://", StringComparison.OrdinalIgnoreCase);
        }

        public void PrintWMMediaType(_WMMediaType amType)
        {
            Logger.Log(string.Format("majortype: {0}, subtype: {1}, formattype: {2}, cbFormat: {3}",
                amType.majortype, amType.subtype, amType.formattype, amType.cbFormat));
        }
        #endregion
    }
}

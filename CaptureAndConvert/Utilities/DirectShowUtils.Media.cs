using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Xml.Serialization;
using CaptureAndConvert.Graphs;

namespace CaptureAndConvert.Utilities
{
    /// <summary>
    /// Media queries other parts make on a file or a tuner: durations, frame grabs, the tuner's
    /// capture folder and scanned DVB networks. Media is read through a DShowFactory graph.
    /// </summary>
    public partial class DirectShowUtils
    {
        /// <summary>
        /// Duration of a media file in 100 ns units, read by opening it in a graph; 0 when unknown.
        /// </summary>
        public long GetVideoFileDurationMedaTime(ApplicationSource applicationSource, string fullPathToFile)
        {
            if (!File.Exists(fullPathToFile))
                HandleRecorderUnsupportedSourceException(E_FAIL, "Source file does not exist.", fullPathToFile);
            using (DShowFactory factory = new DShowFactory())
            {
                factory.AddAsyncFileSource(fullPathToFile);
                factory.RenderSource();
                return factory.GetDuration();
            }
        }

        /// <summary>Duration of a video file in seconds.</summary>
        public double GetVideoFileDuration(ApplicationSource applicationSource, string fullPathToFile)
        {
            return ToSecond(GetVideoFileDurationMedaTime(applicationSource, fullPathToFile));
        }

        /// <summary>Duration of an audio file in 100 ns units.</summary>
        public long GetAudioFileDuration(ApplicationSource applicationSource, string fullPathToFile)
        {
            return GetVideoFileDurationMedaTime(applicationSource, fullPathToFile);
        }

        /// <summary>A 100 ns time as hours:minutes:seconds.milliseconds.</summary>
        public string FormatNanoSeconds(long time100ns)
        {
            return TimeSpan.FromTicks(time100ns).ToString(@"hh\:mm\:ss\.fff");
        }

        /// <summary>Frame size of the first video stream; Size.Empty when unknown.</summary>
        public Size GetVideoFrameSize(string fullPathToFile)
        {
            using (DShowFactory factory = new DShowFactory())
            {
                factory.AddAsyncFileSource(fullPathToFile);
                factory.RenderSource();
                int width, height;
                long avgTimePerFrame;
                factory.GetVideoFormat(out width, out height, out avgTimePerFrame);
                return (width > 0 && height > 0) ? new Size(width, height) : Size.Empty;
            }
        }

        /// <summary>
        /// Grabs the frame at streamTime seconds and saves it, scaled to width x height, as an image
        /// whose format follows the target extension.
        /// </summary>
        public static void GetAVideoFrame(string sourceFile, string targetImageFile, double streamTime, int width, int height)
        {
            Bitmap frame;
            using (DShowFactory factory = new DShowFactory())
            {
                if (factory.AddAsyncFileSource(sourceFile) < 0)
                    HandleRecorderUnsupportedSourceException(E_FAIL, "Source file does not exist.", sourceFile);
                factory.AddSampleGrabber();
                factory.RenderSource();
                frame = factory.GrabFrame(Instance().To100Nanosecond(streamTime));
            }
            if (frame == null)
                HandleRecorderException(E_FAIL, string.Format("Could not grab a video frame from {0}.", sourceFile));
            using (frame)
            using (Bitmap scaled = new Bitmap(frame, width, height))
            {
                scaled.Save(targetImageFile, ImageFormatOf(targetImageFile));
            }
        }

        /// <summary>Grabs a frame of an MP4 file, scaled to the height with the aspect kept.</summary>
        public static void GetAVideoFrameMP4(ApplicationSource applicationSource, string sourceFile, string targetImageFile, double streamTime, int height)
        {
            Size size = Instance().GetVideoFrameSize(sourceFile);
            int width = size.IsEmpty ? height * 4 / 3 : size.Width * height / size.Height;
            GetAVideoFrame(sourceFile, targetImageFile, streamTime, width, height);
        }

        /// <summary>Grabs a frame of a WMV file, scaled to the width with the aspect kept.</summary>
        public static void GetWMVVideoFrame(ApplicationSource applicationSource, string sourceFile, double streamTime, int width, string targetImageFile)
        {
            Size size = Instance().GetVideoFrameSize(sourceFile);
            int height = size.IsEmpty ? width * 3 / 4 : size.Height * width / size.Width;
            GetAVideoFrame(sourceFile, targetImageFile, streamTime, width, height);
        }

        private static ImageFormat ImageFormatOf(string file)
        {
            switch (Path.GetExtension(file).ToLowerInvariant())
            {
                case ".png": return ImageFormat.Png;
                case ".bmp": return ImageFormat.Bmp;
                case ".gif": return ImageFormat.Gif;
                default: return ImageFormat.Jpeg;
            }
        }

        /// <summary>Subtitle format of the first DVB service recorded in a WTV file.</summary>
        public SubtitleEncodingType GetWTVDVBSubtitleFormat(ApplicationSource applicationSource, string fullPathToFile)
        {
            using (DShowFactory factory = new DShowFactory())
            {
                factory.AddSBESource(fullPathToFile);
                return factory.HasSubtitleStream() ? SubtitleEncodingType.bitmap : SubtitleEncodingType.none;
            }
        }

        /// <summary>The folder a tuner records into.</summary>
        public DirectoryInfo GetTunerCaptureDiretory(byte tunerFriendlyID)
        {
            DirectoryInfo folder = new DirectoryInfo(Path.Combine(GetFullPathToDefaultCaptureFolder(appSrc),
                Constants.REG_TUNER_REG_PREFIX + tunerFriendlyID));
            folder.Create();
            return folder;
        }

        /// <summary>The tuning (scanned channel) file of a tuner.</summary>
        public FileInfo GetFreeViewXMLFileInfo(ApplicationSource applicationSource, byte tunerFriendlyID)
        {
            return new FileInfo(Path.Combine(GetFullPathToDefaultCaptureFolder(applicationSource), string.Format("TuningInfo{0}.xml", tunerFriendlyID)));
        }

        /// <summary>The DVB networks saved by a channel scan in the tuning file.</summary>
        public List<DvbNetwork> GetDVBTNetworkList(string fullPathToTuningXmlFile)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(DvbChannel));
            using (StreamReader reader = new StreamReader(fullPathToTuningXmlFile))
            {
                return ((DvbChannel)serializer.Deserialize(reader)).DvbNetworks;
            }
        }

        /// <summary>The name shown for a tuner model, e.g. "WinTV HVR 2200".</summary>
        public string GetTunerDisplayName(CV_TUNER tuner)
        {
            return tuner.ToString().Replace('_', ' ');
        }
    }
}

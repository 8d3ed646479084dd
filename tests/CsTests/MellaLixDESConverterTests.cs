using System;
using System.IO;
using System.Threading;
using MellaLix.DESConverter;
using Xunit;

namespace CsTests
{
    public class MellaLixDESConverterTests
    {
        private static ConvertPath Path(Guid video, string audio, SupportedCompressors compressor, string extension)
        {
            ConvertPath.GetSupportedConvertPaths();
            ConvertPath path = new ConvertPath(video.ToString(), audio, (int)compressor, extension);
            path.CreateConvertPath();
            return path;
        }

        [Fact]
        public void WindowsMediaToDivXAviIsASupportedPathWithItsCode()
        {
            ConvertPath path = Path(SupportedVideoSubtypeGuids.guids[3], SupportedAudioSubtypeGuids.guids[1].ToString(), SupportedCompressors.DivX, ".avi");
            Assert.True(path.IsCurrentConvertPathSupported());
            Assert.Equal(SupportedConvertPathCode.WMV_WMA_DIVX_AVI, path.GetCurrentConvertPathCode());
            Assert.False(Path(SupportedVideoSubtypeGuids.guids[3], SupportedAudioSubtypeGuids.guids[1].ToString(), SupportedCompressors.MP4, ".mp4").IsCurrentConvertPathSupported());
        }

        [Fact]
        public void ConversionOfAMissingClipFailsWithItsMessage()
        {
            ConvertPath path = Path(SupportedVideoSubtypeGuids.guids[3], SupportedAudioSubtypeGuids.guids[1].ToString(), SupportedCompressors.DivX, ".avi");
            path.IsCurrentConvertPathSupported();
            string missing = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".wmv");
            ApplicationException failure = null;
            ManualResetEvent done = new ManualResetEvent(false);
            using (WmvToAviConverter converter = new WmvToAviConverter(new[] { new ClipEntry(missing) }, missing + ".avi", SupportedCompressors.DivX, path))
            {
                converter.OnFailure += delegate(ApplicationException ae) { failure = ae; done.Set(); };
                converter.OnConvertCompleteEvent += delegate { done.Set(); };
                converter.StartConvert();
                Assert.True(done.WaitOne(10000));
            }
            Assert.Contains(VideoConverterMessages.CannotFindSourceClip, Assert.IsType<VideoConverterException>(failure).Message);
        }
    }
}

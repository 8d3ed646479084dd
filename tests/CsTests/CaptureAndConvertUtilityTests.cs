using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Pipes;
using System.Runtime.Serialization.Formatters.Binary;
using System.Threading;
using CaptureAndConvertUtility;
using CaptureAndConvertUtility.Conversion;
using CaptureAndConvertUtility.Graphic;
using CaptureAndConvertUtility.Net;
using ElvaRia.Upload.Components.Controller;
using ElvaRia.Upload.Components.IPC;
using Xunit;

namespace CsTests
{
    public class CaptureAndConvertUtilityTests
    {
        private static string TempFile(string ext)
        {
            return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ext);
        }

        private static void RunWorker(params string[] args)
        {
            typeof(CvCommandAnalyzer).Assembly.EntryPoint.Invoke(null, new object[] { args });
        }

        [Theory]
        [InlineData("image", typeof(CvGraphicProcessor))]
        [InlineData("video", typeof(CvConversionProcessor))]
        [InlineData("upload", typeof(AzureUploadProcessor))]
        [InlineData("libraryconversion", typeof(LibraryVideoProcessor))]
        public void CmdValuePicksItsJob(string cmd, Type job)
        {
            using (IProcedureController pc = new CvCommandAnalyzer(new[] { "-src", "a", "-CMD", "\"" + cmd + "\"" }).GetProcessor())
                Assert.IsType(job, pc);
        }

        [Fact]
        public void UnknownOrWrongCaseCmdGivesNoJob()
        {
            Assert.Null(new CvCommandAnalyzer(new[] { "-cmd", "Image", "-cmd", "convert" }).GetProcessor());
        }

        [Fact]
        public void ImageJobWritesTheCoverImageAtItsSize()
        {
            string src = TempFile(".png"), des = TempFile(".jpg");
            using (Bitmap image = new Bitmap(1280, 640))
                image.Save(src, ImageFormat.Png);
            try
            {
                RunWorker("-cmd", "image", "-src", src, "-des", des, "-method", "ConvertToCoverImage");
                using (Image result = Image.FromFile(des))
                {
                    Assert.Equal(new Size(640, 320), result.Size);
                    Assert.Equal(ImageFormat.Jpeg.Guid, result.RawFormat.Guid);
                }
            }
            finally
            {
                File.Delete(src);
                File.Delete(des);
            }
        }

        private static CvConversionMessage RunVideoJobOverThePipe(string src)
        {
            string pipeName = "h12-" + Guid.NewGuid().ToString("N");
            object received = null;
            using (NamedPipeServerStream server = new NamedPipeServerStream(pipeName, PipeDirection.In))
            {
                Thread reader = new Thread(() =>
                {
                    server.WaitForConnection();
                    received = new BinaryFormatter().Deserialize(server);
                });
                reader.IsBackground = true;
                reader.Start();
                RunWorker("-cmd", "video", "-src", src, "-des", TempFile(".wmv"), "-pipe", pipeName);
                Assert.True(reader.Join(10000));
            }
            return Assert.IsType<CvConversionMessage>(received);
        }

        [Fact]
        public void VideoJobReportsTheMissingDirectShowComponentOverThePipe()
        {
            string src = TempFile(".mpg");
            File.WriteAllBytes(src, new byte[4096]);
            CvConversionMessage message = RunVideoJobOverThePipe(src);
            File.Delete(src);
            Assert.StartsWith("Missing Component:", Assert.IsAssignableFrom<Exception>(message.Tag).Message);
        }

        [Fact]
        public void VideoJobReportsAMissingSourceFileOverThePipe()
        {
            CvConversionMessage message = RunVideoJobOverThePipe(TempFile(".mpg"));
            Assert.IsType<FileNotFoundException>(message.Tag);
        }
    }
}

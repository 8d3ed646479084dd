using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Xml;
using FenviNor;
using SimpleTaskProcessor;
using SimpleTaskProcessor.Models;
using Xunit;

namespace CsTests
{
    public class SimpleTaskProcessorTests
    {
        private static object Call(object target, string method, params object[] args)
        {
            foreach (MethodInfo m in target.GetType().GetMethods(BindingFlags.Instance | BindingFlags.NonPublic))
                if (m.Name == method && m.GetParameters().Length == args.Length && m.GetParameters()[0].ParameterType.IsInstanceOfType(args[0]))
                    return m.Invoke(target, args);
            throw new MissingMethodException(method);
        }

        [Fact]
        public void ReportCountsTheRequestsOfEachVideoFromTheLogs()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(dir);
            File.WriteAllLines(dir + "Lib1RenvoVelRequests.txt", new[] {
                "12|501.wmv|DOMAIN\\ann@pc1|3/4/2012|2:05:09 PM",
                "13|502.wmv|DOMAIN\\bob@pc2|3/5/2012|9:00:00 AM",
                "not a request line",
                "14|999.wmv|DOMAIN\\bob@pc2|3/6/2012|9:00:00 AM" });
            try
            {
                LibraryRequestAnalyzer analyzer = new LibraryRequestAnalyzer();
                object requests = Call(analyzer, "AnalyzeRequestDetails", dir);
                CvCategory physics = new CvCategory { ID = 4, Title = "Physics", Parent = new CvCategory { ID = 2, Title = "Science" } };
                MediaRequestDetails video = new MediaRequestDetails { Category = physics, ID = 7, Title = "Optics", CopyRightAttributes = 1 };
                Dictionary<int, int> chapterIndex = (Dictionary<int, int>)typeof(LibraryRequestAnalyzer)
                    .GetField("videoChapterIndexList", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(analyzer);
                foreach (int chapter in new[] { 501, 502 })
                {
                    video.ChapterRequest.Add(chapter, new List<RequestDetails>());
                    chapterIndex.Add(chapter, 7);
                }
                Dictionary<int, MediaRequestDetails> media = new Dictionary<int, MediaRequestDetails> { { 7, video } };
                Call(analyzer, "LinkRequestDetailsToMediaList", requests, media);
                Call(analyzer, "GenerateReport", media, dir);

                XmlDocument report = new XmlDocument();
                report.Load(Directory.GetFiles(dir, "LibraryRequestReport_*.xml")[0]);
                XmlNamespaceManager ns = new XmlNamespaceManager(report.NameTable);
                ns.AddNamespace("cv", "http://schemas.library-server.example/LibraryServer.xsd");
                XmlNode row = report.SelectSingleNode("/cv:RenvoVelRequestReport/cv:CvVideo", ns);
                Assert.Equal("Science->Physics", row["Category"].InnerText);
                Assert.Equal("Yes", row["ScreenrightsProtected"].InnerText);
                Assert.Equal("2", row["TotalAccessCount"].InnerText);
                Assert.Equal(new DateTime(2012, 3, 5, 9, 0, 0).ToString(), row["LastAccessDate"].InnerText);
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void RequestLogStillOpenForWritingIsRead()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(dir);
            File.WriteAllLines(dir + "RenvoVelRequests.txt", new[] { "12|501.wmv|DOMAIN\\ann@pc1|3/4/2012|2:05:09 PM" });
            try
            {
                // The server appends to its log as File.AppendAllText does: write access, others may read.
                using (new FileStream(dir + "RenvoVelRequests.txt", FileMode.Append, FileAccess.Write, FileShare.Read))
                {
                    object requests = Call(new LibraryRequestAnalyzer(), "AnalyzeRequestDetails", dir);
                    Assert.Equal(501, Assert.Single((List<RequestDetails>)requests).ChapterID);
                }
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void RunWithoutRequestLogsEndsAbortedWithItsStatusMessages()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            List<string> messages = new List<string>();
            ManualResetEvent aborted = new ManualResetEvent(false);
            try
            {
                using (ProcessController controller = new ProcessController())
                {
                    controller.SourceDirectoryPath = dir;
                    controller.State.MessageChanged += delegate { lock (messages) messages.Add(controller.State.Message); };
                    controller.ProcessAborted += delegate { aborted.Set(); };
                    controller.Start();
                    Assert.True(aborted.WaitOne(10000));
                }
                Assert.Equal("Process started.", messages[0]);
                Assert.Contains("Cannot find any RenvoVelRequests", messages[1]);
                Assert.Equal("Process finished.", messages[2]);
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }
    }
}

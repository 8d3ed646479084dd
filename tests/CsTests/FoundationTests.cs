using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using ElvaRia.Components.Configuration;
using ElvaRia.Eventer;
using ElvaRia.LiveCaptionSync;
using Xunit;

namespace CsTests
{
    public class ComponentsConfigurationTests
    {
        [Fact]
        public void LibrarySettingReadsBackWhatWasWritten()
        {
            CConfig.Library.CapturePath = "/tmp/ElvaRia/CaptureTest";
            Assert.Equal("/tmp/ElvaRia/CaptureTest", CConfig.Library.CapturePath);
        }

        [Fact]
        public void ImageCollectionAndPodcastSwitchesAreStoredApart()
        {
            // The library window of the VB tests reads these values too, so they are put back.
            const string library = @"Software\ElvaRia\ElvaRia Library";
            string[] names = { "supportImageCollections", "supportPodcasts" };
            object[] saved = Array.ConvertAll(names, name => RegistryHelper.GetLocalMachineRegistryKeyValue(library, name));
            try
            {
                CConfig.Library.SupportImageCollections = false;
                CConfig.Library.SupportPodcasts = true;
                Assert.False(CConfig.Library.SupportImageCollections);
                Assert.True(CConfig.Library.SupportPodcasts);
            }
            finally
            {
                using (Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(library))
                    for (int i = 0; i < names.Length; i++)
                        if (saved[i] == null) key.DeleteValue(names[i], false); else key.SetValue(names[i], saved[i]);
            }
        }

        [Fact]
        public void ReadingAnAbsentSettingCreatesNoKey()
        {
            string key = @"Software\ElvaRia\Absent " + Guid.NewGuid().ToString("N");
            Assert.Null(RegistryHelper.GetLocalMachineRegistryKeyValue(key, "value"));
            Assert.Null(Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key));
        }
    }

    public class EventerTests
    {
        private class SampleEvent : Event
        {
            public SampleEvent() : base(default(EventId)) { }
        }

        [Fact]
        public async Task PublishedEventReachesItsRegisteredHandler()
        {
            var eventer = new Eventer();
            SampleEvent received = null;
            eventer.RegisterHandler<SampleEvent>(e => { received = e; return Task.CompletedTask; });

            var sent = new SampleEvent();
            await eventer.PublishAsync(sent);

            Assert.Same(sent, received);
        }

        [Fact]
        public async Task EveryHandlerRegisteredFromSeveralThreadsRuns()
        {
            var eventer = new Eventer();
            int runs = 0;
            Parallel.For(0, 20000, i => eventer.RegisterHandler<SampleEvent>(e => { Interlocked.Increment(ref runs); return Task.CompletedTask; }));

            await eventer.PublishAsync(new SampleEvent());

            Assert.Equal(20000, runs);
        }
    }

    public class LiveCaptionSyncTests
    {
        [Fact]
        public void SyncAndCompressMergesGrowingCaptions()
        {
            var srt = Path.GetTempFileName();
            File.WriteAllText(srt,
                "1\n00:00:01,000 --> 00:00:02,000\nHello\n\n" +
                "2\n00:00:02,000 --> 00:00:03,000\nHello world\n\n" +
                "3\n00:00:03,000 --> 00:00:04,000\nHello world again\n\n");

            var result = LiveCaptionService.SyncAndCompress(srt);

            Assert.Single(result);
            Assert.Equal("Hello world again", string.Join(" ", result[0].Text));
            Assert.True(result.HasValidTimes());
        }

        [Fact]
        public void SyncAndCompressLeavesTheCallersCaptionsAsTheyWere()
        {
            var srt = Path.GetTempFileName();
            File.WriteAllText(srt,
                "1\n00:00:01,000 --> 00:00:02,000\nHello\n\n" +
                "2\n00:00:02,000 --> 00:00:03,000\nHello world\n\n" +
                "3\n00:00:03,000 --> 00:00:04,000\nHello world again\n\n");
            var captions = new Subtitles(srt);

            LiveCaptionService.SyncAndCompress(captions);

            Assert.Equal(TimeSpan.FromSeconds(3), captions[2].Start);
        }

        [Fact]
        public void SectionShiftedBeforeTheStartIsWrittenFromZero()
        {
            var srt = Path.GetTempFileName();
            File.WriteAllText(srt,
                "1\n00:00:02,000 --> 00:00:02,500\nWe\n\n" +
                "2\n00:00:02,500 --> 00:00:03,000\nWe are\n\n" +
                "3\n00:00:03,000 --> 00:00:03,500\nWe are live\n\n" +
                "4\n00:00:03,500 --> 00:00:04,000\nWe are live today\n\n");

            LiveCaptionService.SyncAndCompress(srt).Write(srt, true);

            Assert.Equal("00:00:00,000 --> 00:00:02,000", File.ReadAllLines(srt)[1]);
        }

        [Fact]
        public void CaptionFileCutOffAfterATimingLineKeepsTheEarlierCues()
        {
            var srt = Path.GetTempFileName();
            File.WriteAllText(srt,
                "1\n00:00:01,000 --> 00:00:02,000\nHello\n\n" +
                "2\n00:00:02,000 --> 00:00:03,000\n");

            var result = LiveCaptionService.SyncAndCompress(srt);

            Assert.Equal("Hello", string.Join(" ", Assert.Single(result).Text));
        }
    }
}

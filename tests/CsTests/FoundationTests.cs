using System;
using System.IO;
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
    }
}

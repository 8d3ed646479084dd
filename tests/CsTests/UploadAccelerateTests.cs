using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.IO;
using System.Linq;
using ElvaRia.Upload.Accelerate.DataContracts;
using ElvaRia.Upload.Accelerate.UiLogic;
using ElvaRia.Upload.Accelerate.Wpf.ViewModels;
using ElvaRia.Upload.Components;
using Xunit;

// ElvaRiaUploadAccelerateWpf's controllers hand every update to the WPF dispatcher, which Mono cannot load: these tests drive
// the engine its controllers listen to, and the view models' own texts.
public class UploadAccelerateTests
{
    private class Library : ILibraryInfoManager
    {
        private readonly Dictionary<int, LibraryVideoChapterInfo> chapters = new Dictionary<int, LibraryVideoChapterInfo>
        {
            { 11, new LibraryVideoChapterInfo { Record = new LibraryRecordInfo { Id = 1 }, Size = 100 } },
            { 21, new LibraryVideoChapterInfo { Record = new LibraryRecordInfo { Id = 2 }, Size = 200 } },
            { 22, new LibraryVideoChapterInfo { Record = new LibraryRecordInfo { Id = 2 }, Size = 300 } },
        };
        public int GetRecordId(int chapterId) { return chapters[chapterId].Record.Id; }
        public IEnumerable<int> GetRecordIds() { return new[] { 1, 2 }; }
        public IDictionary<int, LibraryVideoChapterInfo> GetChapters() { return chapters; }
    }

    private static FileSyncProcessController CreateEngine(out ProgressCalculator calculator, out FileSearchProgress search, out string repository)
    {
        repository = Path.Combine(Path.GetTempPath(), "accelerate-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(repository);
        File.WriteAllText(Path.Combine(repository, "21.mp4"), "x");
        var services = new ServiceContainer();
        services.AddService(typeof(ILibraryInfoManager), new Library());
        services.AddService(typeof(IProgressCalculator), calculator = new ProgressCalculator { RaiseEvent = true });
        services.AddService(typeof(FileSearchProgress), search = new FileSearchProgress());
        return new FileSyncProcessController(services) { RepositoryDirPath = repository, FileExtension = ".mp4" };
    }

    [Fact]
    public void SyncReportsOverallProgressPerRecordAndTheFilesFound()
    {
        ProgressCalculator calculator; FileSearchProgress search; string repository;
        var engine = CreateEngine(out calculator, out search, out repository);
        var progress = new List<string>();
        var found = new List<string>();
        bool completed = false;
        calculator.ProcessProgressed += (s, e) => progress.Add(string.Format("{0} {1}/{2}", e.State, e.CurrentProgress, e.TotalProgress));
        search.PropertyChanged += (s, e) => { if (e.PropertyName == "LastResult") found.Add(Path.GetFileName(search.LastResult.FilePath)); };
        engine.ProcessCompleted += (s, e) => completed = true;

        engine.Start(true);

        Assert.Equal(new[] { "Started 0/2", "Progressing 1/2", "Progressing 2/2", "Completed 2/2" }, progress);
        Assert.Equal(new[] { "21.mp4" }, found);
        Assert.Equal(FileSearchStates.Completed, search.SearchState);
        Assert.True(completed);
        Assert.False(engine.Running);
        Directory.Delete(repository, true);
    }

    [Fact]
    public void StopEndsTheRunAsCancelled()
    {
        ProgressCalculator calculator; FileSearchProgress search; string repository;
        var engine = CreateEngine(out calculator, out search, out repository);
        ProcessAbortedEventArgs aborted = null;
        calculator.ProcessProgressed += (s, e) => { if (e.State == ProgressEventArgs.States.Progressing) engine.Stop(); };
        engine.ProcessAborted += (s, e) => aborted = e;

        engine.Start(true);

        Assert.IsType<OperationCanceledException>(aborted.Exception);
        Assert.Equal(FileSearchStates.Cancelled, search.SearchState);
        Directory.Delete(repository, true);
    }

    [Fact]
    public void TimeRemainingText()
    {
        var viewModel = new TimeInfoViewModel();

        viewModel.TimeRemained = TimeSpan.MinValue;
        Assert.Equal("estimating time for sync...", viewModel.TimeRemainedText);
        viewModel.TimeRemained = new TimeSpan(2, 5, 30);
        Assert.Equal("estimated time: 2 hours, 5 minutes", viewModel.TimeRemainedText);
        viewModel.TimeRemained = TimeSpan.FromSeconds(40);
        Assert.Equal("estimated time: less than 1 minute", viewModel.TimeRemainedText);
        viewModel.TimeRemained = TimeSpan.Zero;
        Assert.Equal(string.Empty, viewModel.TimeRemainedText);
    }
}

using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.IO;
using System.Linq;
using System.Threading;
using ElvaRia.Upload.Accelerate.DataContracts;
using ElvaRia.Upload.Components;

namespace ElvaRia.Upload.Accelerate.UiLogic
{
    /// <summary>
    /// Reports the overall progress of a sync run.
    /// </summary>
    public interface IProgressCalculator
    {
        event EventHandler<ProgressEventArgs> ProcessProgressed;

        /// <summary>ProcessProgressed is raised only while this is true.</summary>
        bool RaiseEvent { get; set; }
    }

    /// <summary>
    /// Counts processed records against the total of a run.
    /// </summary>
    public class ProgressCalculator : IProgressCalculator
    {
        private long total;
        private long current;

        public event EventHandler<ProgressEventArgs> ProcessProgressed;

        public bool RaiseEvent { get; set; }

        public void Begin(long totalProgress)
        {
            this.total = totalProgress;
            this.current = 0;
            Raise(ProgressEventArgs.States.Started);
        }

        public void Advance()
        {
            this.current++;
            Raise(ProgressEventArgs.States.Progressing);
        }

        public void Complete()
        {
            Raise(ProgressEventArgs.States.Completed);
        }

        public void Fail()
        {
            Raise(ProgressEventArgs.States.Failed);
        }

        private void Raise(ProgressEventArgs.States state)
        {
            var handler = this.ProcessProgressed;
            if (this.RaiseEvent && handler != null)
            {
                handler(this, new ProgressEventArgs { State = state, CurrentProgress = this.current, TotalProgress = this.total });
            }
        }
    }

    /// <summary>
    /// Runs a sync over the library: record by record (ILibraryInfoManager order), it looks for each
    /// chapter's file in the repository and reports it through FileSearchProgress and ProgressCalculator.
    /// Stop ends a run with ProcessAborted carrying an OperationCanceledException.
    /// </summary>
    public class FileSyncProcessController : IServiceProvider, IDisposable
    {
        private readonly ServiceContainer services;
        private readonly object accessLock = new object();
        private CancellationTokenSource cancellation;
        private volatile bool running;

        public event EventHandler ProcessStarted;
        public event EventHandler ProcessCompleted;
        public event EventHandler<ProcessAbortedEventArgs> ProcessAborted;

        public FileSyncProcessController(IServiceProvider parentProvider)
        {
            this.services = new ServiceContainer(parentProvider);
        }

        /// <summary>The folder holding the chapter files, "&lt;chapter id&gt;&lt;FileExtension&gt;".</summary>
        public string RepositoryDirPath { get; set; }

        public string FileExtension { get; set; }

        public bool Running
        {
            get { return this.running; }
        }

        /// <summary>
        /// Starts a run unless one is running; waitForCompletion runs it on the caller's thread,
        /// otherwise on a background thread.
        /// </summary>
        public void Start(bool waitForCompletion)
        {
            CancellationTokenSource cts;
            lock (this.accessLock)
            {
                if (this.running)
                {
                    return;
                }
                this.running = true;
                cts = this.cancellation = new CancellationTokenSource();
            }

            if (waitForCompletion)
            {
                Run(cts.Token);
            }
            else
            {
                new Thread(() => Run(cts.Token)) { IsBackground = true, Name = "FileSyncProcess" }.Start();
            }
        }

        public void Stop()
        {
            lock (this.accessLock)
            {
                if (this.cancellation != null)
                {
                    this.cancellation.Cancel();
                }
            }
        }

        private void Run(CancellationToken token)
        {
            var search = this.GetService<FileSearchProgress>();
            var calculator = this.GetService<IProgressCalculator>() as ProgressCalculator;
            try
            {
                Raise(this.ProcessStarted);
                var library = this.GetService<ILibraryInfoManager>();
                var recordIds = library.GetRecordIds().ToList();
                var chapters = library.GetChapters();

                if (search != null)
                {
                    search.SearchState = FileSearchStates.Started;
                    search.Activity = "Searching library files...";
                }
                if (calculator != null)
                {
                    calculator.Begin(recordIds.Count);
                }

                foreach (int recordId in recordIds)
                {
                    foreach (var chapter in chapters.Where(c => c.Value.Record != null && c.Value.Record.Id == recordId))
                    {
                        token.ThrowIfCancellationRequested();
                        string filePath = Path.Combine(this.RepositoryDirPath ?? string.Empty, chapter.Key + (this.FileExtension ?? string.Empty));
                        if (search != null && File.Exists(filePath))
                        {
                            search.Activity = string.Format("Found {0}", Path.GetFileName(filePath));
                            search.LastResult = new RepositoryFileInfo { FilePath = filePath };
                        }
                    }
                    if (calculator != null)
                    {
                        calculator.Advance();
                    }
                }
                token.ThrowIfCancellationRequested();

                if (search != null)
                {
                    search.Activity = "Search completed.";
                    search.SearchState = FileSearchStates.Completed;
                }
                if (calculator != null)
                {
                    calculator.Complete();
                }
                this.running = false;
                Raise(this.ProcessCompleted);
            }
            catch (Exception ex)
            {
                if (ex is OperationCanceledException)
                {
                    ex = new OperationCanceledException("Sync was cancelled.");
                }
                if (search != null)
                {
                    search.SearchState = ex is OperationCanceledException ? FileSearchStates.Cancelled : FileSearchStates.Aborted;
                }
                if (calculator != null)
                {
                    calculator.Fail();
                }
                this.running = false;
                var handler = this.ProcessAborted;
                if (handler != null)
                {
                    handler(this, new ProcessAbortedEventArgs(ex));
                }
            }
        }

        private void Raise(EventHandler handler)
        {
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        object IServiceProvider.GetService(Type serviceType)
        {
            return this.services.GetService(serviceType);
        }

        public void Dispose()
        {
            Stop();
            this.services.Dispose();
        }
    }
}

namespace ElvaRia.Upload.Adapters
{
    using System.ComponentModel;

    /// <summary>
    /// What the encoder adapter reports about the codec: null until it is known.
    /// </summary>
    public class CodecInfo : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        private bool? hardwareAccelerationInUse;
        public bool? HardwareAccelerationInUse
        {
            get { return this.hardwareAccelerationInUse; }
            set
            {
                if (this.hardwareAccelerationInUse != value)
                {
                    this.hardwareAccelerationInUse = value;
                    var handler = this.PropertyChanged;
                    if (handler != null)
                    {
                        handler(this, new PropertyChangedEventArgs("HardwareAccelerationInUse"));
                    }
                }
            }
        }
    }
}

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace ElvaRia.Upload.Forms
{
    public static partial class UiInvokeExtension
    {
        private static Form baseForm;

        /// <summary>The main window, whose thread WinForms dispatches run on.</summary>
        public static void SetBaseForm(Form form)
        {
            baseForm = form;
        }

        /// <summary>
        /// Runs the action on the base form's thread (waiting for it); without a base form, or on
        /// that thread already, it runs at once.
        /// </summary>
        public static void Dispatch(Action action)
        {
            var form = baseForm;
            if (form == null || form.IsDisposed || !form.IsHandleCreated || !form.InvokeRequired)
            {
                action();
            }
            else
            {
                form.Invoke(action);
            }
        }
    }
}

namespace ElvaRia.Upload.Forms.ViewModels
{
    /// <summary>
    /// Progress of one step (Progress 0..1 and a message); TotalData is the amount of data the step
    /// handles, its weight within a MultipleDataProcessDisplayer.
    /// </summary>
    public class SingleProgressDisplayer : INotifyPropertyChanged, ElvaRia.Upload.Components.IProgressDisplayer
    {
        private string message;
        private double progress;

        public event PropertyChangedEventHandler PropertyChanged;

        public string Message
        {
            get { return message; }
            set { message = value; OnPropertyChanged("Message"); }
        }

        public double Progress
        {
            get { return progress; }
            set { progress = Math.Max(0.0, Math.Min(1.0, value)); OnPropertyChanged("Progress"); }
        }

        protected void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }

    public class SingleDataProcessDisplayer : SingleProgressDisplayer
    {
        public long TotalData { get; set; }
    }

    /// <summary>
    /// The steps of one job, by key: Progress is their progress weighted by TotalData (a step
    /// without data counts as one unit), Message the last message any step gave.
    /// </summary>
    public class MultipleDataProcessDisplayer : SingleProgressDisplayer
    {
        private readonly Dictionary<string, SingleProgressDisplayer> displayers = new Dictionary<string, SingleProgressDisplayer>();

        public void AddDisplayer(string key, SingleProgressDisplayer displayer)
        {
            displayers[key] = displayer;
            displayer.PropertyChanged += OnStepChanged;
        }

        public SingleProgressDisplayer GetDisplayer(string key)
        {
            SingleProgressDisplayer displayer;
            return displayers.TryGetValue(key, out displayer) ? displayer : null;
        }

        private void OnStepChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Message")
            {
                Message = ((SingleProgressDisplayer)sender).Message;
                return;
            }
            double total = 0, done = 0;
            foreach (var step in displayers.Values)
            {
                var data = step as SingleDataProcessDisplayer;
                double weight = (data != null && data.TotalData > 0) ? data.TotalData : 1;
                total += weight;
                done += weight * step.Progress;
            }
            Progress = total > 0 ? done / total : 0;
        }
    }

    /// <summary>What the traditional progress window shows.</summary>
    public class LibraryTraditionalProgressViewModel : INotifyPropertyChanged
    {
        private string title, mainMessage, progressMessage;
        private double progress;
        private long emptySpace;

        public event PropertyChangedEventHandler PropertyChanged;

        public string Title { get { return title; } set { title = value; OnPropertyChanged("Title"); } }
        public string MainMessage { get { return mainMessage; } set { mainMessage = value; OnPropertyChanged("MainMessage"); } }
        public string ProgressMessage { get { return progressMessage; } set { progressMessage = value; OnPropertyChanged("ProgressMessage"); } }
        /// <summary>0..1</summary>
        public double Progress { get { return progress; } set { progress = value; OnPropertyChanged("Progress"); } }
        /// <summary>Free space left on the target drive, in bytes.</summary>
        public long EmptySpace { get { return emptySpace; } set { emptySpace = value; OnPropertyChanged("EmptySpace"); } }

        /// <summary>Follows the displayer: its progress and message become this model's.</summary>
        public void SetProgressDisplayer(SingleProgressDisplayer displayer)
        {
            displayer.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == "Progress") Progress = displayer.Progress;
                else if (e.PropertyName == "Message") ProgressMessage = displayer.Message;
            };
        }

        private void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }
}

namespace ElvaRia.Upload.Forms.Views
{
    using ElvaRia.Upload.Forms.ViewModels;

    /// <summary>A plain progress window bound to a LibraryTraditionalProgressViewModel.</summary>
    public class LibraryTraditionalProgressView : Form
    {
        private readonly Label mainLabel = new Label { Dock = DockStyle.Top, Height = 28, TextAlign = ContentAlignment.MiddleLeft };
        private readonly ProgressBar progressBar = new ProgressBar { Dock = DockStyle.Top, Height = 22, Maximum = 1000 };
        private readonly Label progressLabel = new Label { Dock = DockStyle.Top, Height = 24, TextAlign = ContentAlignment.MiddleLeft };
        private readonly Label spaceLabel = new Label { Dock = DockStyle.Top, Height = 24, TextAlign = ContentAlignment.MiddleLeft };
        private LibraryTraditionalProgressViewModel viewModel;

        public LibraryTraditionalProgressView()
        {
            Size = new Size(460, 150);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterScreen;
            Padding = new Padding(10);
            Controls.Add(spaceLabel);
            Controls.Add(progressLabel);
            Controls.Add(progressBar);
            Controls.Add(mainLabel);
        }

        public LibraryTraditionalProgressViewModel ViewModel
        {
            get { return viewModel; }
            set
            {
                if (viewModel != null) viewModel.PropertyChanged -= OnModelChanged;
                viewModel = value;
                if (viewModel != null) viewModel.PropertyChanged += OnModelChanged;
                Refresh(null, null);
            }
        }

        private void OnModelChanged(object sender, PropertyChangedEventArgs e)
        {
            if (IsDisposed) return;
            if (InvokeRequired) BeginInvoke(new EventHandler(Refresh));
            else Refresh(null, null);
        }

        private void Refresh(object sender, EventArgs e)
        {
            if (viewModel == null || IsDisposed) return;
            Text = viewModel.Title;
            mainLabel.Text = viewModel.MainMessage;
            progressLabel.Text = viewModel.ProgressMessage;
            progressBar.Value = (int)(Math.Max(0.0, Math.Min(1.0, viewModel.Progress)) * 1000);
            spaceLabel.Text = viewModel.EmptySpace > 0 ? string.Format("Free space: {0:N0} MB", viewModel.EmptySpace / (1024 * 1024)) : string.Empty;
        }
    }
}

namespace ElvaRia.Upload.Forms.ServerConnection.Models
{
    /// <summary>The publisher asks for a network share of LocalDirPath reachable as SharedDirPath; the handler sets ShareCreated.</summary>
    public class PublisherSettingEventArgs : EventArgs
    {
        public string LocalDirPath { get; set; }
        public string SharedDirPath { get; set; }
        public bool ShareCreated { get; set; }
    }
}

namespace ElvaRia.Upload.Forms
{
    /// <summary>Log category of the upload forms: its logger is shared with the host's main logger.</summary>
    public class CvLogger : FenviNor.Log.LoggerBase
    {
    }

    public class CvLog : FenviNor.Log.LoggerManager<CvLogger>
    {
    }
}

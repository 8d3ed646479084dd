using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

[assembly: InternalsVisibleTo("CsTests")]

namespace SimpleTaskProcessor
{
    /// <summary>
    /// Starts the program: one window that runs ProcessController on a source folder (request
    /// logs and CVDB.mdb) and a destination folder for the report, and shows its status messages.
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new MainForm());
        }
    }

    internal class MainForm : Form
    {
        private readonly ProcessController controller = new ProcessController();
        private readonly TextBox txtSource = new TextBox();
        private readonly TextBox txtDestination = new TextBox();
        private readonly TextBox txtStatus = new TextBox();
        private readonly Button btnStart = new Button();
        private readonly Button btnStop = new Button();

        internal MainForm()
        {
            Text = "Simple Task Processor";
            ClientSize = new Size(520, 330);
            AddLabel("Source folder:", 12);
            AddLabel("Report folder:", 42);
            txtSource.SetBounds(110, 10, 400, 22);
            txtDestination.SetBounds(110, 40, 400, 22);
            txtSource.Text = controller.SourceDirectoryPath;
            txtDestination.Text = controller.DestinationDirectoryPath;
            btnStart.Text = "Start";
            btnStart.SetBounds(110, 70, 90, 26);
            btnStop.Text = "Stop";
            btnStop.SetBounds(210, 70, 90, 26);
            txtStatus.Multiline = true;
            txtStatus.ReadOnly = true;
            txtStatus.ScrollBars = ScrollBars.Vertical;
            txtStatus.SetBounds(10, 105, 500, 215);
            Controls.AddRange(new Control[] { txtSource, txtDestination, btnStart, btnStop, txtStatus });

            btnStart.Click += delegate
            {
                controller.SourceDirectoryPath = txtSource.Text;
                controller.DestinationDirectoryPath = txtDestination.Text;
                controller.Start();
            };
            btnStop.Click += delegate { controller.Stop(); };
            controller.State.MessageChanged += OnStateMessageChanged;
            FormClosed += delegate
            {
                controller.State.MessageChanged -= OnStateMessageChanged;
                controller.Stop();
                controller.Dispose();
            };
        }

        /// <summary>
        /// Each status message is appended as it is set; it may come from the worker thread.
        /// </summary>
        private void OnStateMessageChanged(object sender, EventArgs e)
        {
            string message = controller.State.Message.Replace("\r\n", "\n").Replace("\n", Environment.NewLine);
            BeginInvoke(new MethodInvoker(delegate { txtStatus.AppendText(message + Environment.NewLine); }));
        }

        private void AddLabel(string text, int top)
        {
            Label label = new Label();
            label.Text = text;
            label.SetBounds(10, top + 3, 100, 20);
            Controls.Add(label);
        }
    }
}

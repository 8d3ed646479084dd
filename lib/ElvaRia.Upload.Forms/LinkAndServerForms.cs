using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ElvaRia.Data.Local;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Controller.Database;
using ElvaRia.Upload.Components.Data;
using ElvaRia.Upload.Forms.ServerConnection.Models;
using FenviNor;
using Microsoft.Win32;

namespace ElvaRia.Upload.Forms
{
    /// <summary>
    /// The links of a library record (MainLinkType): its ElvaRia Online links (Home, HD+, WMV) or its
    /// wireless link on the cache server; for ElvariaStructureBlog it sends the library's folder
    /// structure to ElvaRia Online. The owner form provides the services (data source, sync managers).
    /// </summary>
    public class frmLinkManager : Form
    {
        private const string CacheUrl = "http://{0}:9053/Player.htm?{1}";
        private const string EmbeddedCacheUrl = "<script src=\"http://{0}:9053/e.js?{1}\"></script>";

        private readonly Label statusLabel = new Label { Location = new Point(12, 10), Size = new Size(456, 36) };
        private readonly Label directLabel = new Label { Location = new Point(12, 52), Size = new Size(456, 16), Text = "Direct link:" };
        private readonly TextBox directLinkTextBox = new TextBox { Location = new Point(12, 70), Size = new Size(456, 20), ReadOnly = true };
        private readonly Label htmlLabel = new Label { Location = new Point(12, 98), Size = new Size(456, 16), Text = "Embedded link:" };
        private readonly TextBox htmlLinkTextBox = new TextBox { Location = new Point(12, 116), Size = new Size(456, 40), ReadOnly = true, Multiline = true };
        private readonly Button openButton = new Button { Location = new Point(12, 166), Size = new Size(90, 26), Text = "Open" };
        private readonly Button copyButton = new Button { Location = new Point(108, 166), Size = new Size(90, 26), Text = "Copy" };
        private readonly Button syncButton = new Button { Location = new Point(204, 166), Size = new Size(130, 26), Text = "Synchronise", Visible = false };
        private readonly CheckBox binaryRemovalCheckBox = new CheckBox { Location = new Point(12, 198), Size = new Size(456, 20), Text = "Remove binary data from the library once synchronised", Visible = false };
        private readonly Button closeButton = new Button { Location = new Point(378, 166), Size = new Size(90, 26), Text = "Close", DialogResult = DialogResult.Cancel };

        public frmLinkManager()
        {
            Text = "Link Manager";
            ClientSize = new Size(480, 226);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            CancelButton = closeButton;
            Controls.AddRange(new Control[] { statusLabel, directLabel, directLinkTextBox, htmlLabel, htmlLinkTextBox, openButton, copyButton, syncButton, binaryRemovalCheckBox, closeButton });
            openButton.Click += (s, e) => OpenLink();
            copyButton.Click += (s, e) => { if (directLinkTextBox.Text.Length > 0) Clipboard.SetText(directLinkTextBox.Text); };
            syncButton.Click += (s, e) => SyncStructure();
            closeButton.Click += (s, e) => Close();
            Load += (s, e) => LoadLinks();
        }

        public int RecordId { get; set; }

        public LinkType MainLinkType { get; set; }

        /// <summary>Whether the record's binary data may be removed once it is synchronised (library setting RemoveBinaryData).</summary>
        public bool EnableBinaryDataRemoval
        {
            get { return binaryRemovalCheckBox.Visible; }
            set { binaryRemovalCheckBox.Visible = value; }
        }

        private IServiceProvider Services
        {
            get { return Owner as IServiceProvider; }
        }

        private void LoadLinks()
        {
            try
            {
                if ((MainLinkType & LinkType.ElvariaStructureBlog) != 0)
                {
                    Text = "Folder Structure Sync";
                    statusLabel.Text = "Sends the library's folder structure to ElvaRia Online.";
                    syncButton.Visible = true;
                    directLinkTextBox.Enabled = htmlLinkTextBox.Enabled = openButton.Enabled = copyButton.Enabled = false;
                    return;
                }
                using (var package = new ClkPackage())
                {
                    package.ReadLibraryRecord(RecordId, LibraryInfo.DatabaseFilePath, LibraryInfo.BinaryDirPath);
                    Text = package.Title;
                    if ((MainLinkType & LinkType.Wireless) != 0)
                    {
                        string server = GetCacheServerAddress();
                        statusLabel.Text = string.IsNullOrEmpty(server) ? "No cache server is set up for wireless links." : "Wireless link on the cache server " + server + ".";
                        if (!string.IsNullOrEmpty(server))
                        {
                            directLinkTextBox.Text = string.Format(CacheUrl, server, RecordId);
                            htmlLinkTextBox.Text = string.Format(EmbeddedCacheUrl, server, RecordId);
                        }
                    }
                    else
                    {
                        directLinkTextBox.Text = package.HomeDirectLink;
                        htmlLinkTextBox.Text = package.HomeHtmlLink;
                        statusLabel.Text = string.IsNullOrEmpty(package.HomeDirectLink)
                            ? "This record has no ElvaRia Online link yet: synchronise it with ElvaRia Online first."
                            : ((MainLinkType & LinkType.HdPlus) != 0 ? "ElvaRia Online HD+ link." : "ElvaRia Online link.");
                    }
                }
            }
            catch (Exception ex)
            {
                statusLabel.Text = "The record's links could not be read: " + ex.Message;
                CvLog.RecordMessage(ex, null, "{6B0F07D4-5E3A-4C47-9A1B-2E6C2E9B7F10}");
            }
        }

        private static string GetCacheServerAddress()
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\ElvaRia\ElvaRia Home", false))
            {
                return key == null ? string.Empty : Convert.ToString(key.GetValue("CacheServerAddress", string.Empty));
            }
        }

        private void OpenLink()
        {
            if (directLinkTextBox.Text.Length == 0) return;
            try
            {
                Process.Start(directLinkTextBox.Text);
            }
            catch (Exception ex)
            {
                CvLog.RecordMessage(ex, null, "{0C5E3A51-3B7E-4F2C-8D2B-6A1E5B0D9C21}");
            }
        }

        /// <summary>Every library category, with its path, goes to ElvaRia Online.</summary>
        private void SyncStructure()
        {
            try
            {
                var dataSource = Services == null ? null : (DirectLibraryDataSource)Services.GetService(typeof(DirectLibraryDataSource));
                if (dataSource == null) throw new InvalidOperationException("The library data is not available.");
                var rows = dataSource.RawData.CV_Categories.Where(r => r.RowState != DataRowState.Deleted).ToList();
                var categories = rows.ToDictionary(r => r.ID, r => new CvCategory { ID = r.ID, Title = r.IsNull("CategoryTitle") ? string.Empty : r.CategoryTitle });
                foreach (var row in rows)
                {
                    CvCategory parent = null;
                    if (!row.IsNull("ParentID") && categories.TryGetValue(Convert.ToInt32(row["ParentID"]), out parent))
                        categories[row.ID].Parent = parent;
                }
                new CategorySyncManager(Services).SyncUpdatedCategories(categories.Values.ToList());
                statusLabel.Text = string.Format("{0} folders were sent to ElvaRia Online.", categories.Count);
            }
            catch (Exception ex)
            {
                statusLabel.Text = "The folder structure could not be sent: " + ex.Message;
                CvLog.RecordMessage(ex, null, "{3F8A2C6D-1B4E-4A0F-9E7C-5D2B8A6C4E13}");
            }
        }
    }
}

namespace ElvaRia.Upload.Forms.ServerConnection
{
    /// <summary>The publisher's connection to its library server, as the connection screen changes it.</summary>
    public interface IPublisherSettingManager
    {
        /// <summary>The publisher needs a network share of its data folder.</summary>
        event EventHandler<PublisherSettingEventArgs> NetworkShareCreationRequested;

        /// <summary>The server address or paths were saved.</summary>
        event EventHandler PublisherConfigurationChanged;
    }

    /// <summary>One per program, so handlers attached once see every connection screen.</summary>
    public class PublisherSettingManager : IPublisherSettingManager
    {
        public static readonly PublisherSettingManager Default = new PublisherSettingManager();

        public event EventHandler<PublisherSettingEventArgs> NetworkShareCreationRequested;

        public event EventHandler PublisherConfigurationChanged;

        /// <summary>Asks the host to share localDirPath as sharedDirPath; true when the share was made.</summary>
        public bool RequestNetworkShare(string localDirPath, string sharedDirPath)
        {
            var args = new PublisherSettingEventArgs { LocalDirPath = localDirPath, SharedDirPath = sharedDirPath };
            NetworkShareCreationRequested?.Invoke(this, args);
            return args.ShareCreated;
        }

        public void SaveRemoteServer(string serverIp, string dataPath, string databaseFilePath, string localCachePath)
        {
            ServerSettingManager.SaveRemoteServerSetting(serverIp, dataPath, databaseFilePath, localCachePath);
            PublisherConfigurationChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}

namespace ElvaRia.Upload.Forms.ServerConnection.Views
{
    /// <summary>
    /// The library server this publisher works with: its address and the shared paths of its data,
    /// database and local cache; Test tries the server's sync port, Save stores the setting.
    /// </summary>
    public class MainView : Form, IServiceProvider
    {
        private ServiceContainer services;
        private readonly TextBox serverTextBox = new TextBox();
        private readonly TextBox dataPathTextBox = new TextBox();
        private readonly TextBox databasePathTextBox = new TextBox();
        private readonly TextBox cachePathTextBox = new TextBox();
        private readonly Label statusLabel = new Label { Location = new Point(12, 132), Size = new Size(456, 20) };

        public MainView()
        {
            Text = "Library Server Connection";
            ClientSize = new Size(480, 196);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            AddRow(0, "Server address:", serverTextBox);
            AddRow(1, "Data path:", dataPathTextBox);
            AddRow(2, "Database file:", databasePathTextBox);
            AddRow(3, "Local cache path:", cachePathTextBox);
            var testButton = new Button { Text = "Test", Location = new Point(12, 160), Size = new Size(90, 26) };
            var saveButton = new Button { Text = "Save", Location = new Point(282, 160), Size = new Size(90, 26) };
            var closeButton = new Button { Text = "Close", Location = new Point(378, 160), Size = new Size(90, 26), DialogResult = DialogResult.Cancel };
            testButton.Click += (s, e) => Test();
            saveButton.Click += (s, e) => Save();
            CancelButton = closeButton;
            Controls.AddRange(new Control[] { statusLabel, testButton, saveButton, closeButton });
            Load += (s, e) => LoadSetting();
        }

        private void AddRow(int row, string caption, TextBox box)
        {
            Controls.Add(new Label { Text = caption, Location = new Point(12, 15 + row * 28), Size = new Size(110, 20) });
            box.Location = new Point(126, 12 + row * 28);
            box.Size = new Size(342, 20);
            Controls.Add(box);
        }

        /// <summary>The view's services: the parent's, plus the program's IPublisherSettingManager and an IServerSettingManager.</summary>
        public void InitializeServices(IServiceProvider parentProvider)
        {
            services = new ServiceContainer(parentProvider);
            if (parentProvider == null || parentProvider.GetService(typeof(IPublisherSettingManager)) == null)
                services.AddService(typeof(IPublisherSettingManager), PublisherSettingManager.Default);
            if (parentProvider == null || parentProvider.GetService(typeof(IServerSettingManager)) == null)
                services.AddService(typeof(IServerSettingManager), new ServerSettingManager());
        }

        public object GetService(Type serviceType)
        {
            return services == null ? null : services.GetService(serviceType);
        }

        private void LoadSetting()
        {
            using (var net = new CvNetEx())
            {
                serverTextBox.Text = net.GetRemoteServerIP();
                dataPathTextBox.Text = net.GetRemoteLibraryServerDataPath();
                databasePathTextBox.Text = net.GetRemoteLibraryServerDatabasePath();
                cachePathTextBox.Text = net.GetRemoteLibraryServerLocalCacheDataPath();
            }
        }

        private void Test()
        {
            try
            {
                var manager = (IServerSettingManager)GetService(typeof(IServerSettingManager));
                var address = System.Net.Dns.GetHostAddresses(serverTextBox.Text.Trim()).First(a => a.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork);
                var endPoint = new System.Net.IPEndPoint(address, ServerSettingManager.SyncPort);
                statusLabel.Text = manager.IsConnectable(endPoint) ? "The library server answers at " + endPoint + "." : "The library server does not answer at " + endPoint + ".";
            }
            catch (Exception ex)
            {
                statusLabel.Text = "The library server could not be reached: " + ex.Message;
            }
        }

        private void Save()
        {
            try
            {
                var manager = (PublisherSettingManager)GetService(typeof(IPublisherSettingManager));
                manager.SaveRemoteServer(serverTextBox.Text.Trim(), dataPathTextBox.Text.Trim(), databasePathTextBox.Text.Trim(), cachePathTextBox.Text.Trim());
                statusLabel.Text = "The connection setting was saved.";
            }
            catch (Exception ex)
            {
                statusLabel.Text = "The connection setting could not be saved: " + ex.Message;
                CvLog.RecordMessage(ex, null, "{8E4D1B2A-7C3F-4E6B-A5D0-1F9C2B7E3A44}");
            }
        }
    }
}

namespace ElvaRia.Upload.Forms.BinaryContentDeletion
{
    /// <summary>
    /// Binary content removal: lists the library records whose binary files may be removed (they
    /// are synchronised with ElvaRia Online) and removes them through the library's ILibraryContentDeleter.
    /// </summary>
    public class MainView2 : Form, IServiceProvider
    {
        private ServiceContainer services;
        private readonly ListView recordListView = new ListView { View = View.Details, CheckBoxes = true, FullRowSelect = true, Dock = DockStyle.Fill };
        private readonly Label statusLabel = new Label { Dock = DockStyle.Bottom, Height = 22 };
        private readonly Button deleteButton = new Button { Text = "Remove binary data", Dock = DockStyle.Bottom, Height = 28 };

        public MainView2()
        {
            Text = "Binary Content Removal";
            ClientSize = new Size(520, 400);
            recordListView.Columns.Add("ID", 60);
            recordListView.Columns.Add("Title", 320);
            recordListView.Columns.Add("State", 120);
            Controls.Add(recordListView);
            Controls.Add(deleteButton);
            Controls.Add(statusLabel);
            deleteButton.Click += (s, e) => DeleteChecked();
            Load += (s, e) => LoadRecords();
        }

        public void InitializeServices(IServiceProvider parentProvider)
        {
            services = new ServiceContainer(parentProvider);
        }

        public object GetService(Type serviceType)
        {
            return services == null ? null : services.GetService(serviceType);
        }

        private ILibraryContentDeleter Deleter
        {
            get { return (ILibraryContentDeleter)GetService(typeof(ILibraryContentDeleter)); }
        }

        private void LoadRecords()
        {
            recordListView.Items.Clear();
            var dataSource = (DirectLibraryDataSource)GetService(typeof(DirectLibraryDataSource));
            var deleter = Deleter;
            if (dataSource == null || deleter == null || !deleter.IsBinaryDeletionEnabled())
            {
                statusLabel.Text = "Binary content removal is not enabled for this library.";
                deleteButton.Enabled = false;
                return;
            }
            foreach (var row in dataSource.RawData.CV_Videos.Where(r => r.RowState != DataRowState.Deleted))
            {
                string state = deleter.IsBinaryDeleted(row.ID) ? "Removed" : deleter.IsBinaryReadyToDelete(row.ID) ? "Ready" : "Not synchronised";
                var item = new ListViewItem(new[] { row.ID.ToString(), row.IsNull("VideoTitle") ? string.Empty : row.VideoTitle, state }) { Tag = row.ID };
                recordListView.Items.Add(item);
            }
            statusLabel.Text = string.Format("{0} records.", recordListView.Items.Count);
        }

        private void DeleteChecked()
        {
            var deleter = Deleter;
            var ids = recordListView.CheckedItems.Cast<ListViewItem>().Select(i => (int)i.Tag).Where(id => deleter.IsBinaryReadyToDelete(id)).ToArray();
            if (ids.Length == 0)
            {
                statusLabel.Text = "None of the checked records is ready for removal.";
                return;
            }
            if (MessageBox.Show(this, string.Format("Remove the binary data of {0} records from the library?", ids.Length), Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes) return;
            deleter.BeginDeletion(new LibraryContentDeletionState { RecordIds = ids });
            LoadRecords();
        }
    }
}

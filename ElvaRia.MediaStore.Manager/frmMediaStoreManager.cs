using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Web;
using System.Windows.Forms;
using ElvaRia.Components.CommonFolder;
using ElvaRia.Components.Configuration;
using ElvaRia.Components.Net;
using ElvaRia.MediaStore.Components.DownloadManager;
using ElvaRia.MediaStore.Manager.Enums;
using ElvaRia.MediaStore.Manager.Helpers;
using ElvaRia.MediaStore.Manager.StoreService;


using FenviNor;
using ElvaRia.MediaStore.Manager.ViewModels;
namespace ElvaRia.MediaStore.Manager
{
    public class frmMediaStoreManager : Form
    {
        #region Constants
        private const string TIMEOUT_CODE = "-2146697211";

        private const int MAX_DOWNLOAD_PANEL_HEIGHT = 176;
        private const int MIN_DOWNLOAD_PANEL_HEIGHT = 41;
        private const int NUMBER_OF_ANIMATION_STEPS = 15;
        private const int ANIMATION_SLEEP = 2;
        #endregion

        #region Variables
        private System.Windows.Forms.Label lblDragHandle;
        private System.Windows.Forms.Panel pnlBrowserPanel;
        private System.Windows.Forms.Panel pnlDownloadPanel;
        private System.Windows.Forms.Label lblCurtain;
        private System.Windows.Forms.PictureBox picLoading;
        private System.Windows.Forms.Label lblMessage;
        private System.Windows.Forms.ImageList imgScrollMove;
        private System.Windows.Forms.PictureBox picAjaxLoader;
        private System.Windows.Forms.Panel pnlDownloadBar;
        private System.Windows.Forms.Panel pnlDownloadBarBase;
        private System.Windows.Forms.PictureBox picScrollMove;
        private System.Windows.Forms.PictureBox picDownloads;
        private System.ComponentModel.IContainer Components;
        private System.ComponentModel.IContainer components;
        private ucDownloadTable _ucDownloadTable;
        #endregion

        #region Properties
        private ManagerViewModel Model { get; set; }
        private MediaStoreService StoreService { get; set; }
        #endregion

        #region Constructors
        public frmMediaStoreManager()
        {
            InitializeComponent();

            // Perform initialisation.
            Initialise();
        }
        #endregion

        #region Methods

        /// <summary>
        /// Perform initial set-up of control and prepares Media Store website to be
        /// loaded into the control.
        /// </summary>
        private void Initialise()
        {
            // Create the ViewModels required.
            Model = new ManagerViewModel();

            // Initialise the StoreService
            StoreService = new MediaStoreService();

            // Set up and position the browser in the panel.
            Model.Browser.Location = new Point(0, 0);
            Model.Browser.Dock = DockStyle.Fill;

            Model.Browser.ClearSessionCookies();
            Model.Browser.Silent = true;
            pnlBrowserPanel.Controls.Add(Model.Browser);

            
            // Add event handlers for the browser.
            Model.Browser.BrowserError += cwbBrowser_BrowserError;
            Model.Browser.DocumentCompleted += cwbBrowser_DocumentCompleted;
            Model.Browser.Navigating += cwbBrowser_Navigating;
            Model.Browser.NavigationError += cwbBrowser_NavigationError;

            // Gets and sets the current proxy. 
            CvNetEx cvNetEx = new CvNetEx();
            Model.Browser.Proxy = cvNetEx.GetCurrentProxy();

            // Sets the user-agent to a specific string.
            UpdateUserAgent();

            // Navigates to the login page of the Media Store site.
            Model.Browser.Navigate(MediaStoreUtilities.LandingPageUrl);

            // Displays the courtain and any details of a browser error (hidden at first). Hides
            // the loading icon, which is only used if there is a connection error.
            ShowLoading(true);

            // Initialisation of download manager.
            string finishPageUrl = CConfig.MediaStore.Domain + MediaStorePage.DownloadPage;
            Model.DownloadManager = new DownloadManager(finishPageUrl);

            // Subscribe to download manager events.
            Model.DownloadManager.ItemAdded += dmDownloadManager_ItemAdded;
            Model.DownloadManager.ItemStateChanged += dmDownloadManager_ItemStateChanged;
            Model.DownloadManager.ItemProgressChanged += dmDownloadManager_ItemProgressChanged;

            // Subscribe to download table control events.
            _ucDownloadTable.RowButtonClicked += dtDownloadTable_RowButtonClicked;
            _ucDownloadTable.Width = pnlDownloadPanel.Width;

            int currentHeight = System.Windows.Forms.SystemInformation.WorkingArea.Height;
            if (currentHeight > 800)
            {
                currentHeight = 800;
            }
            this.Size = new Size(this.Width, currentHeight);

            // The download list will be hidden at first.
            HideDownloadList();

            // Any incomplete downloads from the previous instance of the Manager are added.
            CheckPreviousDownloads();
        }
        #endregion

        #region Form Setup

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMediaStoreManager));
            this.pnlDownloadPanel = new System.Windows.Forms.Panel();
            this._ucDownloadTable = new ucDownloadTable();
            this.pnlDownloadBarBase = new System.Windows.Forms.Panel();
            this.pnlDownloadBar = new System.Windows.Forms.Panel();
            this.picDownloads = new System.Windows.Forms.PictureBox();
            this.picScrollMove = new System.Windows.Forms.PictureBox();
            this.lblDragHandle = new System.Windows.Forms.Label();
            this.pnlBrowserPanel = new System.Windows.Forms.Panel();
            this.picAjaxLoader = new System.Windows.Forms.PictureBox();
            this.lblMessage = new System.Windows.Forms.Label();
            this.picLoading = new System.Windows.Forms.PictureBox();
            this.lblCurtain = new System.Windows.Forms.Label();
            this.imgScrollMove = new System.Windows.Forms.ImageList(this.components);
            this.pnlDownloadPanel.SuspendLayout();
            this.pnlDownloadBar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picDownloads)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picScrollMove)).BeginInit();
            this.pnlBrowserPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picAjaxLoader)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picLoading)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlDownloadPanel
            // 
            this.pnlDownloadPanel.Controls.Add(this._ucDownloadTable);
            this.pnlDownloadPanel.Controls.Add(this.pnlDownloadBarBase);
            this.pnlDownloadPanel.Controls.Add(this.pnlDownloadBar);
            this.pnlDownloadPanel.Controls.Add(this.lblDragHandle);
            this.pnlDownloadPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlDownloadPanel.Location = new System.Drawing.Point(0, 537);
            this.pnlDownloadPanel.Name = "pnlDownloadPanel";
            this.pnlDownloadPanel.Size = new System.Drawing.Size(922, 176);
            this.pnlDownloadPanel.TabIndex = 2;
            // 
            // _ucDownloadTable
            // 
            this._ucDownloadTable.Dock = System.Windows.Forms.DockStyle.Fill;
            this._ucDownloadTable.Location = new System.Drawing.Point(0, 33);
            this._ucDownloadTable.Name = "_ucDownloadTable";
            this._ucDownloadTable.Size = new System.Drawing.Size(922, 135);
            this._ucDownloadTable.TabIndex = 5;
            // 
            // pnlDownloadBarBase
            // 
            this.pnlDownloadBarBase.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlDownloadBarBase.BackgroundImage")));
            this.pnlDownloadBarBase.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlDownloadBarBase.Location = new System.Drawing.Point(0, 168);
            this.pnlDownloadBarBase.Name = "pnlDownloadBarBase";
            this.pnlDownloadBarBase.Size = new System.Drawing.Size(922, 8);
            this.pnlDownloadBarBase.TabIndex = 4;
            // 
            // pnlDownloadBar
            // 
            this.pnlDownloadBar.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlDownloadBar.BackgroundImage")));
            this.pnlDownloadBar.Controls.Add(this.picDownloads);
            this.pnlDownloadBar.Controls.Add(this.picScrollMove);
            this.pnlDownloadBar.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pnlDownloadBar.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlDownloadBar.Location = new System.Drawing.Point(0, 0);
            this.pnlDownloadBar.Name = "pnlDownloadBar";
            this.pnlDownloadBar.Size = new System.Drawing.Size(922, 33);
            this.pnlDownloadBar.TabIndex = 3;
            this.pnlDownloadBar.Click += new System.EventHandler(this.pnlStatus_Click);
            // 
            // picDownloads
            // 
            this.picDownloads.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("picDownloads.BackgroundImage")));
            this.picDownloads.Location = new System.Drawing.Point(8, 0);
            this.picDownloads.Name = "picDownloads";
            this.picDownloads.Size = new System.Drawing.Size(95, 33);
            this.picDownloads.TabIndex = 4;
            this.picDownloads.TabStop = false;
            this.picDownloads.Click += new System.EventHandler(this.lblDownloads_Click);
            // 
            // picScrollMove
            // 
            this.picScrollMove.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("picScrollMove.BackgroundImage")));
            this.picScrollMove.Location = new System.Drawing.Point(112, 0);
            this.picScrollMove.Name = "picScrollMove";
            this.picScrollMove.Size = new System.Drawing.Size(15, 33);
            this.picScrollMove.TabIndex = 3;
            this.picScrollMove.TabStop = false;
            // 
            // lblDragHandle
            // 
            this.lblDragHandle.Location = new System.Drawing.Point(0, 0);
            this.lblDragHandle.Name = "lblDragHandle";
            this.lblDragHandle.Size = new System.Drawing.Size(100, 23);
            this.lblDragHandle.TabIndex = 2;
            this.lblDragHandle.Click += new System.EventHandler(this.lblDragHandle_Click);
            this.lblDragHandle.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lblDragHandle_MouseDown);
            this.lblDragHandle.MouseUp += new System.Windows.Forms.MouseEventHandler(this.lblDragHandle_MouseUp);
            this.lblDragHandle.MouseMove += new System.Windows.Forms.MouseEventHandler(this.lblDragHandle_MouseMove);
            // 
            // pnlBrowserPanel
            // 
            this.pnlBrowserPanel.BackColor = System.Drawing.SystemColors.Control;
            this.pnlBrowserPanel.Controls.Add(this.picAjaxLoader);
            this.pnlBrowserPanel.Controls.Add(this.lblMessage);
            this.pnlBrowserPanel.Controls.Add(this.picLoading);
            this.pnlBrowserPanel.Controls.Add(this.lblCurtain);
            this.pnlBrowserPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlBrowserPanel.Location = new System.Drawing.Point(0, 0);
            this.pnlBrowserPanel.Name = "pnlBrowserPanel";
            this.pnlBrowserPanel.Size = new System.Drawing.Size(922, 536);
            this.pnlBrowserPanel.TabIndex = 1;
            // 
            // picAjaxLoader
            // 
            this.picAjaxLoader.Image = ((System.Drawing.Image)(resources.GetObject("picAjaxLoader.Image")));
            this.picAjaxLoader.Location = new System.Drawing.Point(352, 416);
            this.picAjaxLoader.Name = "picAjaxLoader";
            this.picAjaxLoader.Size = new System.Drawing.Size(220, 19);
            this.picAjaxLoader.TabIndex = 3;
            this.picAjaxLoader.TabStop = false;
            // 
            // lblMessage
            // 
            this.lblMessage.BackColor = System.Drawing.Color.White;
            this.lblMessage.Font = new System.Drawing.Font("Arial", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMessage.Location = new System.Drawing.Point(264, 400);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(496, 136);
            this.lblMessage.TabIndex = 2;
            // 
            // picLoading
            // 
            this.picLoading.BackColor = System.Drawing.Color.White;
            this.picLoading.Image = ((System.Drawing.Image)(resources.GetObject("picLoading.Image")));
            this.picLoading.Location = new System.Drawing.Point(112, 272);
            this.picLoading.Name = "picLoading";
            this.picLoading.Size = new System.Drawing.Size(680, 168);
            this.picLoading.TabIndex = 1;
            this.picLoading.TabStop = false;
            // 
            // lblCurtain
            // 
            this.lblCurtain.BackColor = System.Drawing.Color.White;
            this.lblCurtain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblCurtain.Location = new System.Drawing.Point(0, 0);
            this.lblCurtain.Name = "lblCurtain";
            this.lblCurtain.Size = new System.Drawing.Size(922, 536);
            this.lblCurtain.TabIndex = 0;
            // 
            // imgScrollMove
            // 
            this.imgScrollMove.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgScrollMove.ImageStream")));
            this.imgScrollMove.TransparentColor = System.Drawing.Color.Transparent;
            this.imgScrollMove.Images.SetKeyName(0, "");
            this.imgScrollMove.Images.SetKeyName(1, "");
            // 
            // frmMediaStoreManager
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(922, 713);
            this.Controls.Add(this.pnlBrowserPanel);
            this.Controls.Add(this.pnlDownloadPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimumSize = new System.Drawing.Size(740, 732);
            this.Name = "frmMediaStoreManager";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ElvaRia Media Store";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMediaStoreManager_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmMediaStoreManager_FormClosed);
            this.pnlDownloadPanel.ResumeLayout(false);
            this.pnlDownloadBar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picDownloads)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picScrollMove)).EndInit();
            this.pnlBrowserPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picAjaxLoader)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picLoading)).EndInit();
            this.ResumeLayout(false);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.Components != null))
            {
                this.Components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        /// <summary>
        /// This is a public method used by the Client Portal to determine whether or not the user
        /// is authenticated against the ElvaRia Media Store web site.
        /// </summary>
        /// <returns></returns>
        public static User SignIn()
        {
            frmSignIn ss = new frmSignIn();
            ss.StartPosition = FormStartPosition.CenterParent;
            ss.ShowDialog();

            // Returns the user held by the sign-in form once it has been closed.
            return ss.Model.User;
        }

        #region Event Handlers
        /// <summary>
        /// Triggered when any error occurs as the Browser is loading. Such events
        /// are logged.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cwbBrowser_BrowserError(object sender, ElvaRiaWebBrowserErrorEventArgs e)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("An error occured whilst the ElvaRia Browser was being loaded. Please try again.");
            sb.Append(Environment.NewLine + "Message: " + e.ErrorException.Message);

            Model.ErrorMessage = sb.ToString();

            // Need to hide the courtain
            ShowLoading(false);

            MsUtilLog.RecordMessage(e.ErrorException,
                        "An internal Media Store Browser error has occured.",
                        "{9DB8F2FA-C38A-47c2-AAA3-F07334CE4A1B}");
        }

        /// <summary>
        /// Triggered when there was a navigation error, e.g. the servers are not available, so
        /// we cannot navigate to the login page. 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cwbBrowser_NavigationError(object sender, ElvaRiaWebBrowserNavigationErrorEventArgs e)
        {

            // Stop the Browser from loading the page - the default action is to display
            // a page not found error.
            Model.Browser.Stop();

            // Add a message to the message label.
            StringBuilder sb = new StringBuilder();
            sb.Append("Could not connect to the ElvaRia Media Store.");
            sb.Append(Environment.NewLine + "The service may be temporarily unavailable.");

            Model.ErrorMessage = sb.ToString();

            // Check for cwbBrowser timeout error message.
            if (e.StatusCode == TIMEOUT_CODE)
            {
                // Check that the page being navigated to is different to the landing page. This allows
                // to distinguish from a problem navigating to the page, e.g the server is down, and
                // from an unavailable service.
                if (e.NavigateErrorEvent.uRL.ToString().StartsWith(CConfig.MediaStore.Domain))
                {
                    Model.NavigationError = true;
                }
            }

            // Hide the panel containing the download list and bar.
            pnlDownloadBar.Visible = false;

            // Hide the loading icon, as it is not required, but leave the courtain and
            // error message lable.
            ShowLoading(false);

            MsUtilLog.RecordMessage(new Exception(),
                        "An error occured as the Media Store Browser was navigating to " + e.NavigateErrorEvent.uRL + " (status code: " + e.StatusCode + ").",
                        "{9DB8F2FA-C38A-47c2-AAA3-F07334CE4A1B}");

        }


        /// <summary>
        /// Event fires when the DocumentCompleted event is ready, when navigation is completed
        /// for that document, i.e. all readyStates are clompleted.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cwbBrowser_DocumentCompleted(object sender, ElvaRiaWebBrowserDocumentCompletedEventArgs e)
        {
            // Only un-hide the browser if there is no navigation error.
            if (!Model.NavigationError)
            {
                HideLoading();
            }
        }

        /// <summary>
        /// This event fires before we have completed navigating to any web page, including
        /// before the login page - just navigating onto the browser control. This can cause a problem
        /// whilst a download is being added in another asynchronous thread.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cwbBrowser_Navigating(object sender, ElvaRiaWebBrowserNavigatingEventArgs e)
        {
            // Only actoin purchase links.
            if (e.Url.IndexOf(MediaStorePage.PurchaseFlag) > 0)
            {
                // Check to see whether the ElvaRia Browser is authenticating against a proxy.
                // If it is, it is able to browse, but should not attempt to add a download.
                if (e.IsAuthenticationChallenge)
                {
                    return;
                }

                // Cancel the navigation - don't actually want the
                // browser to try to visit the finish page.
                e.Cancel = true;

                // Parse the Url of the page navigating to get the AssetGuid
                // and then attempt to add a new download.
                AddDownload(e.Url);
            }

            if (e.Url.IndexOf(MediaStorePage.PackagePurchaseFlag) > 0)
            {
                if (e.IsAuthenticationChallenge)
                {
                    return;
                }

                e.Cancel = true;

                AddPackageDownload(e.Url);
            }

            if (e.Url.IndexOf(MediaStorePage.NotDownloadedPurchaseFlag) > 0)
            {
                if (e.IsAuthenticationChallenge)
                {
                    return;
                }

                e.Cancel = true;

                AddNotDownloadedPurchases(sender, e);
            }
        }

        /// <summary>
        /// Toggles the view state of the download list, projecting the download manager as
        /// either collapsed or expanded.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lblDragHandle_Click(object sender, EventArgs e)
        {
            // Toggle "expand/minimise" state of control.
            Model.IsDownloadManagerCollapsed = !Model.IsDownloadManagerCollapsed;

            // Adjust the layout of the form appropriately.
            if (Model.IsDownloadManagerCollapsed)
            {
                pnlDownloadPanel.Height = lblDragHandle.Height;
                pnlBrowserPanel.Height = this.Height - 30 - lblDragHandle.Height;
                lblDragHandle.Text = "Show";
            }
            else
            {
                pnlDownloadPanel.Height = Model.DownloadManagerThresholdHeight;
                pnlBrowserPanel.Height = this.Height - 30 - pnlDownloadPanel.Height;
                lblDragHandle.Text = "Hide";
            }
        }

        /// <summary>
        /// Toggles the flag that indicates whether or not the drag and drop is possible.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lblDragHandle_MouseDown(object sender, MouseEventArgs e)
        {
            Model.IsHandleDragging = true;
            Model.PreviousDragY = e.Y;
        }


        /// <summary>
        /// Toggles the flag that indicates whether or not the drag and drop is possible.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lblDragHandle_MouseUp(object sender, MouseEventArgs e)
        {
            Model.IsHandleDragging = false;
            pnlDownloadPanel.Height = this.Height - 30 - pnlBrowserPanel.Height;
            pnlDownloadPanel.Top = pnlBrowserPanel.Height + Model.PanelSpacing;
        }

        /// <summary>
        /// Performs drag and drop capability for the download panel's drag handle.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lblDragHandle_MouseMove(object sender, MouseEventArgs e)
        {
            if (Model.IsHandleDragging)
            {
                if (Model.PreviousDragY == e.Y)
                {
                    return;
                }

                // Change the heights of the panels based on the difference
                // between the dragged y-position and the original y position
                pnlBrowserPanel.Height += e.Y - Model.PreviousDragY;

                // Update the previous drag coordinate.
                Model.PreviousDragY = e.Y;
            }
        }

        private void dmDownloadManager_ItemAdded(object sender, DownloadManagerItemAddedEventArgs e)
        {
            // Add the new DownloadItem to the download notification list.
            _ucDownloadTable.AddItem(e.Item);

            // Show the notification, if it has not been shown already.
            ShowDownloadList();
        }

        private void dmDownloadManager_ItemStateChanged(object sender, DownloadItemStateChangedEventArgs e)
        {
            // Update the corresponding ListItem
            _ucDownloadTable.UpdateItemState(e);
        }

        private void dmDownloadManager_ItemProgressChanged(object sender, DownloadItemProgressChangedEventArgs e)
        {
            // Update the corresponding ListItem.
            _ucDownloadTable.UpdateItemProgress(e);
        }

        private void dtDownloadTable_RowButtonClicked(object sender, DownloadTableRowButtonClickedEventArgs e)
        {
            switch (e.Action)
            {
                case DownloadAction.Resume:
                    Model.DownloadManager.PerformDownloadItemResume(e);
                    break;
                case DownloadAction.Pause:
                    Model.DownloadManager.PerformDownloadItemPause(e);
                    break;
                case DownloadAction.Cancel:
                    Model.DownloadManager.PerformDownloadItemCancel(e);
                    break;
                case DownloadAction.Clear:
                    Model.DownloadManager.PerformDownloadItemClear(e);
                    break;
            }
        }

        private void frmMediaStoreManager_FormClosing(object sender, FormClosingEventArgs e)
        {
            // If importing is not yet complete, don't allow or to close unless doing so manually.
            if (!Model.DownloadManager.IsImportingComplete)
            {
                DialogResult dr = MessageBox.Show("Closing the Media Store whilst importing is in progress could corrupt your ElvaRia Library Database." + Environment.NewLine + "Click No to close at a later time.",
                                                  this.Text,
                                                  MessageBoxButtons.YesNo,
                                                  MessageBoxIcon.Question,
                                                  MessageBoxDefaultButton.Button2);

                if (dr == DialogResult.No)
                {
                    e.Cancel = true;
                }
                else
                {
                    SaveCurrentDownloads();
                }
            }
            else if (!Model.DownloadManager.AreDownloadsComplete)
            {
                // Put a warning message here.
                string message = "Your current downloads will be restarted automatically the" + Environment.NewLine +
                                 "next time ElvaRia Media Store is opened." + Environment.NewLine +
                                 Environment.NewLine +
                                 "Close ElvaRia Media Store now?" + Environment.NewLine;

                DialogResult result = MessageBox.Show(message, this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);

                if (result == DialogResult.No)
                {
                    e.Cancel = true;
                }
                else
                {
                    SaveCurrentDownloads();
                }
            }
            else
            {
                SaveCurrentDownloads();
            }
        }

        private void frmMediaStoreManager_FormClosed(object sender, FormClosedEventArgs e)
        {
            Application.Exit();
        }

        private void pnlStatus_Click(object sender, EventArgs e)
        {
            ToggleDownloadList();
        }

        private void lblDownloads_Click(object sender, EventArgs e)
        {
            ToggleDownloadList();
        }

        /// <summary>
        /// Triggered when a confirmation or declination event occurs on the purchase form.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void pf_PurchaseConfirmedOrDeclined(object sender, PurchaseConfirmationEventArgs e)
        {
            // Retrieve the form object from the handled passed in the eventargs object.
            Form purchaseForm = (Form)Control.FromHandle(e.SourceFormHandle);

            // Close the form
            purchaseForm.Close();

            // Check to see whether the service failed (connectivity).
            if (e.ServiceFailed)
            {
                // Notify the user of service failure.
                string message = "An error occured whilst contacting the ElvaRia Media Store. The service" + Environment.NewLine +
                                 " may be temporarily unavailable or you do not have internet connectivity.";

                MessageBox.Show(message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else
            {
                // If the user confirmed their purchase.
                if (e.Confirmed)
                {
                    // url encode the title and purchase order.
                    string title = HttpUtility.UrlEncode(e.Title);
                    string purchaseOrder = HttpUtility.UrlEncode(e.PurchaseOrder);

                    // Add the download for the selected package.
                    string url = CConfig.MediaStore.Domain
                                 + MediaStorePage.RequestPage
                                 + "?aid=" + e.AssetGuid
                                 + "&pid=" + e.PriceGuid
                                 + "&tle=" + title
                                 + "&siz=" + e.FileSize
                                 + "&ord=" + purchaseOrder;

                    Model.DownloadManager.AddDownload(url, e.UserGuid);
                }
            }
        }

        /// <summary>
        /// Triggered when a confirmation or declination event occurs on the package purchase form.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void form_PackagePurchaseConfirmedOrDeclined(object sender, PackagePurchaseConfirmationEventArgs e)
        {
            // Retrieve the form object from the handled passed in the eventargs object.
            Form packagePurchaseForm = (Form)Control.FromHandle(e.SourceFormHandle);

            // Close the form
            packagePurchaseForm.Close();

            // Check to see whether the service failed (connectivity).
            if (e.ServiceFailed)
            {
                // Notify the user of service failure.
                string message = "An error occured whilst contacting the ElvaRia Media Store. The service" + Environment.NewLine +
                                 " may be temporarily unavailable or you do not have internet connectivity.";

                MessageBox.Show(message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else
            {
                // If the user confirmed their purchase.
                if (e.Confirmed)
                {
                    // url encode the purchase order.
                    string purchaseOrder = HttpUtility.UrlEncode(e.PurchaseOrder);
                    string packageGuid = e.PackageGuid;
                    string priceGuid = string.Empty;

                    // Add the downloads for the selected package.
                    List<Asset> assets = this.GetAssetsByPackage(e.PackageGuid);
                    foreach (Asset asset in assets)
                    {
                        // url encode the title.
                        string title = HttpUtility.UrlEncode(asset.Title);

                        // Add the download for the selected package.
                        string url = CConfig.MediaStore.Domain
                                     + MediaStorePage.RequestPage
                                     + string.Format("?aid={0}&pid={1}&siz={2}&pkgid={3}&tle={4}&ord={5}",
                                        asset.AssetGuid, priceGuid, asset.Filesize, packageGuid, title, purchaseOrder);

                        Model.DownloadManager.AddDownload(url, e.UserGuid);
                    }
                }
            }
        }

        /// <summary>
        /// Gets all the assets specified by the package guid.
        /// </summary>
        /// <param name="packageGuid"></param>
        /// <returns></returns>
        private List<Asset> GetAssetsByPackage(string packageGuid)
        {
            // Use the service to returns all assets in the package
            Asset[] assets = this.StoreService.GetAssetsByPackage(ManagerConfigurationData.StoreServiceAccessKey, packageGuid);
            return new List<Asset>(assets);
        }

        /// <summary>
        /// Gets all not downloaded assets.
        /// </summary>
        /// <returns></returns>
        private List<Asset> GetPurchaseNotDownloadedAssets()
        {
            // Use the service to return all not downloaded assets..
            Asset[] assets = this.StoreService.GetPurchaseNotDownloadedAssets(ManagerConfigurationData.StoreServiceAccessKey, ManagerPersistentData.CustomerCrmId);
            return new List<Asset>(assets);
        }
        #endregion

        #region Additional Methods

        /// <summary>
        /// Sets the web browswer's user-agent string to be some string indicating that the current browsing context is within a website.
        /// </summary>
        private void UpdateUserAgent()
        {
            // The proxy credential goes into the user-agent string.
            string encodedProxyAuthorization = GetEncodedProxyAuthorization();

            // Get with Manager version number.
            string managerVersion = GetManagerVersionNumber();

            Dictionary<string, string> userAgentDictionary = new Dictionary<string, string>();
            userAgentDictionary["msmv"] = managerVersion;
            userAgentDictionary["si"] = ManagerPersistentData.SchoolInstitution;
            userAgentDictionary["epa"] = encodedProxyAuthorization;
            userAgentDictionary["ci"] = ManagerPersistentData.CustomerCrmId.ToString();
            userAgentDictionary["ue"] = ManagerPersistentData.UserEmail;
            userAgentDictionary["ul"] = ManagerPersistentData.UserCulture.Name;
            string userAgentString = StringHelper.GenerateJsonString(userAgentDictionary);

            int length = CConfig.MediaStore.UserAgentTruncateLength;

            if (length > 0)
            {
                try
                {
                    MsUtilLog.RecordMessage(null,
                        "User agent truncation enabled at length of: " + length.ToString(),
                        "{E4E30207-4C4F-44BC-A070-1B93B00410CD}");

                    string currentUserAgent = Model.Browser.GetUserAgent();

                    //Proceed to truncate user agent if even our truncate length is less than current user agent.
                    if (currentUserAgent.Length > length)
                    {
                        MsUtilLog.RecordMessage(null,
                            "Prepare to truncate user agent: " + currentUserAgent,
                            "{F37E1EA1-CEB6-4604-B28F-FD91A3D6A17E}");

                        //Prepare to truncate user agent.
                        string newUserAgent = currentUserAgent.Substring(0, length).Trim() + ")";

                        //Reset user agent. 
                        Model.Browser.SetUserAgent(newUserAgent);

                        MsUtilLog.RecordMessage(null,
                            "Finished truncate user agent: " + newUserAgent,
                            "{6F413C93-5BF4-4907-A899-AB837C86282D}");
                    }
                }
                catch (Exception ex)
                {
                    //Log exception and continue. We should be ok to continue using shorten user agent.
                    MsUtilLog.RecordMessage(ex,
                        "Failed to truncate User Agent string.",
                        "{89C4DC05-AA0B-4fd9-87B5-0BDE9758EBFC}");
                }
            }
            

            try
            {
                // Performs modification of the UserAgent with the WebBrowser control.
                Model.Browser.SetUserAgentParam(userAgentString);
            }
            catch (Exception ex)
            {
                // Logs a non-fatal error that the process of setting the Media Store parameters of the User Agent
                // has caused an exception.
                MsUtilLog.RecordMessage(ex,
                   "Failed to set Media Store parameters to User Agent string.",
                   "{0E443358-DA27-4d02-A2A7-C844898806E6}");
            }
        }

        /// <summary>
        /// Gets and encodes the proxy credentials for the browser object to log into the Media Store with.
        /// </summary>
        /// <returns>The base64Encoded to the proxy credentials.</returns>
        private string GetEncodedProxyAuthorization()
        {
            // If the proxy object is null - default the result to empty/null.
            if (ManagerPersistentData.Proxy == null)
            {
                return string.Empty;
            }

            // The network credentials stored.
            NetworkCredential networkCredential = null;

            try
            {
                // If the proxy object and credentials exist.
                if (ManagerPersistentData.Proxy != null && ManagerPersistentData.Proxy.Credentials != null)
                {
                    // Returns an object that is the credentials for the Media Store.
                    networkCredential = ManagerPersistentData.Proxy.Credentials.GetCredential(new Uri(MediaStorePage.DefaultLandingPageUrl),
                                            "Basic");
                }
            }
            catch
            {
                return string.Empty;
            }


            // If there are any network credentials stored.
            if (networkCredential != null && !string.IsNullOrEmpty(networkCredential.UserName))
            {
                // Combine the username and password into a string,
                string authorization = string.Format("{0}:{1}", networkCredential.UserName, networkCredential.Password);

                // ASCII encode it.
                byte[] asciiEncoding = Encoding.ASCII.GetBytes(authorization);

                // Produce 64-based string and return it as the result of this method.
                return Convert.ToBase64String(asciiEncoding);
            }

            return string.Empty;
        }

        /// <summary>
        /// Gets the manager version number from the assembly.
        /// </summary>
        /// <returns>The manager version number.</returns>
        private string GetManagerVersionNumber()
        {
            // Gets the version of the current assembly.
            Version version = Assembly.GetAssembly(GetType()).GetName().Version;

            // Returns the version number as a string.
            return version.ToString();
        }

        /// <summary>
        /// Checks for any previous incomplete downloads from the previous instance
        /// of the Media Store.
        /// </summary>
        private void CheckPreviousDownloads()
        {
            // Nothing to restore if the file was not found.
            if (!System.IO.File.Exists(MediaStoreUtilities.MediaStoreUserXmlFilePath))
            {
                return;
            }

            // Initialises a new xml Download controller and gets the download items.
            XmlDownloadController xmlDownloadController = new XmlDownloadController(MediaStoreUtilities.MediaStoreUserXmlFilePath);
            try
            {
                DownloadItem[] downloadItems = xmlDownloadController.GetDownloads();

                if (downloadItems.Length > 0)
                {
                    Model.DownloadManager.AddDownload(downloadItems);
                }
            }
            catch (Exception ex)
            {
                MsUtilLog.RecordMessage(ex, "Problem getting previous downloads.", "{899A8497-F6B2-40e0-A6D9-F1FFA962BF52}");
            }
        }

        /// <summary>
        /// Saves the current downloads that are required to be resumed later on,
        /// if the download is incomplete.
        /// </summary>
        private void SaveCurrentDownloads()
        {

            DownloadItem[] downloadingItems;

            // If there are downloads remaining, pause them.
            if (!Model.DownloadManager.AreDownloadsComplete)
            {
                downloadingItems = Model.DownloadManager.PauseAndGetDownloadingItems();
            }
            else
            {
                downloadingItems = new DownloadItem[0];
            }

            // Save local xml file.
            XmlDownloadController xdc = new XmlDownloadController(MediaStoreUtilities.MediaStoreUserXmlFilePath);
            xdc.SaveDownloads(downloadingItems);
        }

        /// <summary>
        /// Perform the actual addition of the download with the DownloadManager.
        /// </summary>
        /// <param name="url"></param>
        private void AddDownload(string url)
        {
            // Only add later on pages which correspond to actual downloads, e.g. the type
            // of the asset and the price are required to kick off the asset download.
            if (url.IndexOf(MediaStorePage.PurchaseFlag) <= 0)
            {
                MsUtilLog.RecordMessage(null,
                        "Download method triggered by a non-downloading page: " + url,
                        "{18FBE745-DA6A-4051-8FE7-0B2F91235892}");
                return;
            }

            // If the user does not have the correct privilege to download the asset, return.
            if (!MediaStoreUtilities.IsValidUser(ManagerPersistentData.UserRoleId)) 
            {
                MsUtilLog.RecordMessage(null,
                        "Fail to authenticate user before download.",
                        "{E71A6DB9-372C-4677-983D-17BD4AF81F3B}");
                return;
            }

            // Parse the AssetGuid out of the url.
            string assetGuid = HttpUtility.UrlDecode(QueryString.FromUrl(url)["aid"]);

            // Opens new form to confirm that the user would like to purchase and download the
            // specified asset.
            frmPurchaseConfirmation pf = new frmPurchaseConfirmation(assetGuid);
            pf.PurchaseConfirmedOrDeclined += new PurchaseConfirmationHandler(pf_PurchaseConfirmedOrDeclined);
            pf.ShowDialog();
        }

        /// <summary>
        /// Perform the actual addition of the download with the DownloadManager by getting correct package guids and pricing guids associated to
        /// an order and asset.
        /// </summary>
        /// <param name="url"></param>
        private void AddPackageDownload(string url)
        {
            // Only add later on pages which correspond to actual downloads, e.g. the type
            // of the asset and the price are required to kick off the asset download.
            if (url.IndexOf(MediaStorePage.PackagePurchaseFlag) <= 0)
            {
                MsUtilLog.RecordMessage(null,
                        "Package download method triggered by a non-downloading page: " + url,
                        "{A84EA602-B700-4DD2-92F9-FF1D4D982676}");
                return;
            }

            // A valid user is required.
            if (!MediaStoreUtilities.IsValidUser(ManagerPersistentData.UserRoleId)) 
            {
                MsUtilLog.RecordMessage(null,
                        "Fail to authenticate user before download.",
                        "{AD4B2A85-48BA-4CA8-9B0E-FBA6A350A326}");
                return;
            }

            // Parse the PackageGuid out of the url.
            string packageGuid = HttpUtility.UrlDecode(QueryString.FromUrl(url)["packageGuid"]);

            // Opens new form to confirm that the user would like to purchase and download the
            // specified package.
            frmPackagePurchase pf = new frmPackagePurchase(packageGuid);
            pf.PackagePurchaseConfirmedOrDeclined += new PackagePurchaseConfirmationHandler(form_PackagePurchaseConfirmedOrDeclined);
            pf.ShowDialog();
        }

        /// <summary>
        /// Download the not previously downloaded purchased assets, 
        /// which are caused by power off his Manager, orderitemdownloadresult by LMS.
        /// </summary>
        private void AddNotDownloadedPurchases(object sender, ElvaRiaWebBrowserNavigatingEventArgs e)
        {
            // Only add later on pages which correspond to actual downloads, e.g. the type
            // of the asset and the price are required to kick off the asset download.
            if (e.Url.IndexOf(MediaStorePage.NotDownloadedPurchaseFlag) <= 0)
            {
                MsUtilLog.RecordMessage(null,
                        "NotDownloadedPurchase method triggered by a non-downloading page: " + e.Url,
                        "{D9581E3A-7C47-4011-A1E1-D767BE5FA9BD}");
                return;
            }

            // A valid user is required.
            if (!MediaStoreUtilities.IsValidUser(ManagerPersistentData.UserRoleId)) 
            {
                MsUtilLog.RecordMessage(null,
                        "Fail to authenticate user before download.",
                        "{B3E377C2-3FEC-4027-B382-43D05A9329D4}");
                return;
            }

            string orderGuid = string.Empty;
            string priceGuid = string.Empty;

            // Add the not downloaded assets - due to download failure or the user has power off his Manager etc.
            List<Asset> assets = this.GetPurchaseNotDownloadedAssets();
            foreach (Asset asset in assets)
            {
                string packageGuid = asset.LibraryGuid;

                // url encode the title.
                string title = HttpUtility.UrlEncode(asset.Title);

                // Add the not downloaded.
                string url = CConfig.MediaStore.Domain
                                + MediaStorePage.RequestPage
                                + string.Format("?aid={0}&pid={1}&siz={2}&pkgid={3}&tle={4}&ord={5}",
                                asset.AssetGuid, priceGuid, asset.Filesize, packageGuid, title, orderGuid);

                Model.DownloadManager.AddDownload(url, ManagerPersistentData.UserGuid);
            }
        }

        /// <summary>
        /// Un/hides the loading courtain and messages, with an option to choose whether
        /// the Ajax Loader animated GIF image is made visible or not.
        /// </summary>
        /// <param name="showAjaxLoader"></param>
        private void ShowLoading(bool showAjaxLoader)
        {
            lblCurtain.Show();
            picLoading.Show();
            lblMessage.Text = Model.ErrorMessage;
            lblMessage.Show();

            if (showAjaxLoader)
            {
                picAjaxLoader.Show();
            }
        }

        /// <summary>
        /// Hides the loading images and course.
        /// </summary>
        private void HideLoading()
        {
            lblCurtain.Hide();
            picLoading.Hide();
            picAjaxLoader.Hide();
            lblMessage.Hide();
        }

        /// <summary>
        /// Toggles the downloading panel to either expand if it is collapsed, or collapse if it is
        /// expanded.
        /// </summary>
        private void ToggleDownloadList()
        {
            if (pnlDownloadPanel.Height <= MIN_DOWNLOAD_PANEL_HEIGHT)
            {
                ShowDownloadList();
            }
            else
            {
                HideDownloadList();
            }
        }

        /// <summary>
        /// Expands the height of the download panel so that the user can see the progress of the
        /// download(s).
        /// </summary>
        private void ShowDownloadList()
        {
            // Don't do this method if the download list is already expanded.
            if (pnlDownloadPanel.Height > MIN_DOWNLOAD_PANEL_HEIGHT)
            {
                return;
            }

            int incrementHeight = (pnlBrowserPanel.Height - (ClientSize.Height - MAX_DOWNLOAD_PANEL_HEIGHT)) / NUMBER_OF_ANIMATION_STEPS;

            try
            {
                for (int i = 0; i < NUMBER_OF_ANIMATION_STEPS; i++)
                {
                    pnlBrowserPanel.Height -= incrementHeight;
                    pnlDownloadPanel.Height = ClientSize.Height - pnlBrowserPanel.Height;
                    pnlDownloadPanel.Refresh();
                    pnlBrowserPanel.Refresh();
                    Thread.Sleep(ANIMATION_SLEEP);
                }
            }
            catch (Exception ex)
            {
                // Logs the exception details.
                MsUtilLog.RecordMessage(ex,
                    "Failed on MediaStoreManager::showDownloadList()",
                    "{EB81C2A2-6765-441C-8E03-7030E238ACD0}");
            }

            _ucDownloadTable.xtblDownloadTable.Scrollable = true;
        }

        /// <summary>
        /// Collapses the download panel to just display the incomplete downloads that are currently happening.
        /// </summary>
        private void HideDownloadList()
        {
            // Cannot hide the download list as it is already collapsed.
            if (pnlDownloadPanel.Height <= MIN_DOWNLOAD_PANEL_HEIGHT)
            {
                return;
            }

            int incrementHeight = (pnlDownloadPanel.Height - MIN_DOWNLOAD_PANEL_HEIGHT) / NUMBER_OF_ANIMATION_STEPS;

            try
            {
                for (int i = 0; i < NUMBER_OF_ANIMATION_STEPS; i++)
                {
                    pnlDownloadPanel.Height -= incrementHeight;
                    pnlBrowserPanel.Height = ClientSize.Height - pnlDownloadPanel.Height;
                    pnlDownloadPanel.Refresh();
                    pnlBrowserPanel.Refresh();
                    Thread.Sleep(ANIMATION_SLEEP);
                }
            }
            catch (Exception ex)
            {
                // Logs the exception details.
                MsUtilLog.RecordMessage(ex,
                    "Failed on Minimising Download List",
                    "{1D5AF6EB-8677-4D92-91B4-CA47035485B6}");
            }
            _ucDownloadTable.xtblDownloadTable.Scrollable = false;
        }
        #endregion
    }
}

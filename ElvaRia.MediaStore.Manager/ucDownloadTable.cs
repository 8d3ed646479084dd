/*
 * A Windows Forms control that shows downloads in an XPTable grid, one row per download, matched
 * by id. The constructor loads three status icons from embedded resources, and every row added
 * later shares that array. AddItem appends a row, and UpdateItemProgress and UpdateItemState find
 * a row by id and change it, removing it when its state becomes ClearedRemoved. A click on a cell
 * button is mapped to a DownloadAction by the button's text and raised through RowButtonClicked
 * with the row's id and state. Updates only change something once AddItem has added a row with the
 * same id.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Reflection; 
using System.IO;
using System.Windows.Forms;
using System.Web;
using XPTable.Editors;
using XPTable.Events;
using XPTable.Models;

namespace ElvaRia.MediaStore.Manager
{
	/// <summary>
	/// Summary description for ucDownloadTable.
	/// </summary>
	public class ucDownloadTable : System.Windows.Forms.UserControl
	{
        public XPTable.Models.Table xtblDownloadTable;
        private XPTable.Models.TextColumn xtcTitle;
        private XPTable.Models.ProgressBarColumn xpcProgress;
        private XPTable.Models.TextColumn xtcFilesize;
        private XPTable.Models.ButtonColumn xbcOption;
        private XPTable.Models.ColumnModel xcmFields;
        private XPTable.Models.TableModel xtmRecords;
        private XPTable.Models.ButtonColumn xbcResume;
        private XPTable.Models.ImageColumn xicImageStatus;
		private System.ComponentModel.Container components = null;

        // icon
        private Image[] imgXPTableIcons;

        public ucDownloadTable()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

            Assembly currentAssembly;
            currentAssembly = Assembly.GetExecutingAssembly();
            // The array has three slots, filled at the positions named by DownloadTableRow's index
            // constants. If a resource name does not match an embedded resource,
            // GetManifestResourceStream returns null and building the control fails.
            imgXPTableIcons = new Image[3];
            imgXPTableIcons[DownloadTableRow.SPACER_ICON_INDEX] = Image.FromStream(currentAssembly.GetManifestResourceStream("ElvaRia.MediaStore.Manager.Views.spacer.gif"));
            imgXPTableIcons[DownloadTableRow.WARNING_ICON_INDEX] = Image.FromStream(currentAssembly.GetManifestResourceStream("ElvaRia.MediaStore.Manager.Views.warning.gif"));
            imgXPTableIcons[DownloadTableRow.TICK_ICON_INDEX] = Image.FromStream(currentAssembly.GetManifestResourceStream("ElvaRia.MediaStore.Manager.Views.tick.gif"));
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.xtblDownloadTable = new XPTable.Models.Table();
            this.xcmFields = new XPTable.Models.ColumnModel();
            this.xtcTitle = new XPTable.Models.TextColumn();
            this.xicImageStatus = new XPTable.Models.ImageColumn();
            this.xpcProgress = new XPTable.Models.ProgressBarColumn();
            this.xtcFilesize = new XPTable.Models.TextColumn();
            this.xbcResume = new XPTable.Models.ButtonColumn();
            this.xbcOption = new XPTable.Models.ButtonColumn();
            this.xtmRecords = new XPTable.Models.TableModel();
            ((System.ComponentModel.ISupportInitialize)(this.xtblDownloadTable)).BeginInit();
            this.SuspendLayout();
            // 
            // xtblDownloadTable
            // 
            this.xtblDownloadTable.ColumnModel = this.xcmFields;
            this.xtblDownloadTable.ColumnResizing = false;
            this.xtblDownloadTable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.xtblDownloadTable.EditStartAction = XPTable.Editors.EditStartAction.Click;
            this.xtblDownloadTable.EnableToolTips = true;
            this.xtblDownloadTable.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.xtblDownloadTable.HoverTime = 500;
            this.xtblDownloadTable.Location = new System.Drawing.Point(0, 0);
            this.xtblDownloadTable.Name = "xtblDownloadTable";
            this.xtblDownloadTable.Size = new System.Drawing.Size(592, 150);
            this.xtblDownloadTable.TabIndex = 0;
            this.xtblDownloadTable.TableModel = this.xtmRecords;
            this.xtblDownloadTable.ToolTipAutoPopDelay = 30000;
            this.xtblDownloadTable.ToolTipInitialDelay = 500;
            this.xtblDownloadTable.ToolTipShowAlways = true;
            this.xtblDownloadTable.CellButtonClicked += new XPTable.Events.CellButtonEventHandler(this.xtblDownloadTable_CellButtonClicked);
            this.xtblDownloadTable.Click += new System.EventHandler(this.xtblDownloadTable_Click);
            this.xtblDownloadTable.MouseWheel += new System.Windows.Forms.MouseEventHandler(this.xtblDownloadTable_MouseWheel);
            // 
            // xcmFields
            // 
            this.xcmFields.Columns.AddRange(new XPTable.Models.Column[] {
            this.xtcTitle,
            this.xicImageStatus,
            this.xpcProgress,
            this.xtcFilesize,
            this.xbcResume,
            this.xbcOption});
            // 
            // xtcTitle
            // 
            this.xtcTitle.Text = "Title";
            this.xtcTitle.Width = 405;
            // 
            // xicImageStatus
            // 
            this.xicImageStatus.Text = "Status";
            this.xicImageStatus.Width = 110;
            // 
            // xpcProgress
            // 
            this.xpcProgress.Text = "Progress";
            this.xpcProgress.Width = 130;
            // 
            // xtcFilesize
            // 
            this.xtcFilesize.Text = "File size";
            this.xtcFilesize.Width = 90;
            // 
            // xbcResume
            // 
            this.xbcResume.Text = "";
            // 
            // xbcOption
            // 
            this.xbcOption.Text = "";
            // 
            // xtmRecords
            // 
            this.xtmRecords.RowHeight = 19;
            // 
            // ucDownloadTable
            // 
            this.Controls.Add(this.xtblDownloadTable);
            this.Name = "ucDownloadTable";
            this.Size = new System.Drawing.Size(592, 150);
            ((System.ComponentModel.ISupportInitialize)(this.xtblDownloadTable)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

        #region Table event handlers
        private void xtblDownloadTable_CellButtonClicked(object sender, XPTable.Events.CellButtonEventArgs e)
        {
            // The cast works because AddItem only ever adds DownloadTableRow rows.
            DownloadTableRow row = (DownloadTableRow)e.Cell.Row;

            DownloadTableRowButtonClickedEventArgs clickEventArgs =
                new DownloadTableRowButtonClickedEventArgs(row.Id);
            // The row's state is copied as it is at the moment of the click, so subscribers can
            // judge the action against what the row showed.
            clickEventArgs.State = row.State;

            // The match is exact and case-sensitive. Any other text, such as an empty button,
            // leaves Action at its default value, and the event is still raised.
            switch (e.Cell.Text)
            {
                case "Pause":
                    clickEventArgs.Action = DownloadAction.Pause;
                    break;
                
                case "Resume":
                    clickEventArgs.Action = DownloadAction.Resume;
                    break;
                
                case "Cancel":
                    clickEventArgs.Action = DownloadAction.Cancel;
                    break;

                case "Clear":
                    clickEventArgs.Action = DownloadAction.Clear;
                    break;
                default:
                    break;
            }

            OnRowButtonClicked(clickEventArgs);
        }

        private void xtblDownloadTable_Click(object sender, EventArgs e)
        {

        }

        private void xtblDownloadTable_MouseWheel(object sender, MouseEventArgs e)
        {

        }
        #endregion

        #region Download table events
        // Declare an event 
        public event DownloadTableRowButtonClickedHandler RowButtonClicked;
        
        // Invoke the event, using the object that is passed from upload sender
        protected void OnRowButtonClicked(DownloadTableRowButtonClickedEventArgs e)
        {
            // We always need to check whether there any subscribers on the event 
            //  before invoking it. handler will be null if there are no subscribers
            if (RowButtonClicked != null)
            {
                // The control itself is passed as the sender.
                RowButtonClicked(this, e);
            }
        }
        #endregion

        #region Public methods
        
        /// <summary>
        /// Add a new row to the table
        /// </summary>       
        public void AddItem(DownloadItem item)
        {
            // Each row gets a reference to the same icon array that the constructor loaded.
            DownloadTableRow newRow = new DownloadTableRow(imgXPTableIcons);
            newRow.Id = item.Id;
            newRow.Filesize = item.ContentLength;
            newRow.State = item.State;            

            // check title string length
            string str = item.Title;
            // Titles longer than 70 characters are cut, so a 100-character title becomes its first
            // 70 characters plus "..." (73 in all). The cut counts encoded characters because
            // decoding happens afterwards, so the decoded text can be shorter than that.
            str = (item.Title.Length > 70) ? item.Title.Substring(0, 70) + "..." : item.Title;
            str = HttpUtility.UrlDecode(str);

            newRow.Title = str;            

            // add row to table            
            xtmRecords.Rows.Add(newRow);
        }

        /// <summary>
        /// Update progress event token
        /// </summary>       
        public void UpdateItemProgress(DownloadItemProgressChangedEventArgs e)
        {
            // An update for an unknown id is dropped without a log entry, unlike in
            // UpdateItemState.
            DownloadTableRow item = GetRow(e.Id);
            if (item == null)
            {
                return;
            }
            item.Progress = e.Progress;
            // File size is overwritten with each report's ContentLength, not only the value given
            // to AddItem.
            item.Filesize = e.ContentLength;
        }

        /// <summary>
        /// Update item satate
        /// </summary>       
        public void UpdateItemState(DownloadItemStateChangedEventArgs e)
        {
            DownloadTableRow item = GetRow(e.Id);

            if (item == null)
            {
                MsUtilLog.RecordMessage(null, string.Format("Cannot find targeted item in the download list. Item ID: {0}, Asset ID: {1}", e.Id, e.AssetId), "{9213C56E-4B1E-4263-A383-6F6DC6276BED}");
                return;
            }

            // The state is stored before the removal check, so the row holds the final state even
            // when it is then removed.
            item.State = e.State;

            // item removed
            if (e.State == DownloadItemState.ClearedRemoved)
            {
                // Once the row is removed, later updates for this id no longer find it: progress
                // updates are ignored, and state updates are logged as not found.
                xtmRecords.Rows.Remove(item);
                return;
            }
            
            // failed
            if (e.State == DownloadItemState.Failed && e.Error != null)
            {
                // The error text becomes the row's tooltip only for a failed state that carries an
                // error.
                item.ErrorToolTip = e.Error.Message;
            }
            else
            {
                // Any other state clears an earlier error message, so a retried download stops
                // showing the old failure.
                item.ErrorToolTip = string.Empty;
            }
        }

        #endregion

        #region Private methods

        // get row base on the reference Id from (DownloadItem class Id)
        // ensure item Id is the same as DownloadItem-Id
        private DownloadTableRow GetRow(string id)
        {
            DownloadTableRow itemRow = null;

            // A linear scan over all rows, so its cost grows with the row count. If two rows share
            // an id, the first one found is returned.
            foreach (DownloadTableRow row in xtmRecords.Rows)
            {
                if (row.Id.Equals(id))
                {
                    itemRow = row;
                    break;
                }
            }

            // Null means no row has this id, and both update methods check for it.
            return itemRow;
        }
        #endregion
	}
}

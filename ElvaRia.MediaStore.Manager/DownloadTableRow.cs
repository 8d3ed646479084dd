/*
 * Shows one download as a table row with six cells: title, status text and icon, progress, size, a
 * resume cell and an option cell. The State setter does most of the work. Assigning a
 * DownloadItemState rewrites the captions and enabled flags of the resume and option cells and the
 * status text and icon, and for most states it also resets Progress. The icon array given to the
 * constructor is stored and read through the three index constants.
 */
using System;
using System.Collections.Generic;
using XPTable.Models;
using System.Drawing;

namespace ElvaRia.MediaStore.Manager
{
    public class DownloadTableRow : Row
    {
        /// <summary>
        /// These index into the icons array. Initialise requires the array to hold exactly three
        /// images, so each index is valid.
        /// </summary>
        public const int SPACER_ICON_INDEX = 0,
                    WARNING_ICON_INDEX = 1,
                    TICK_ICON_INDEX = 2;

        private Image[] icons;

        private Cell title, progress, filesize;
        /// <summary>
        /// Raw size behind Filesize. While it is zero or less, the next assignment is accepted.
        /// </summary>
        private double _filesize;
        private Cell resume, option;
        private Cell imageStatus;

        private DownloadItemState state;

        public String Id { get; set; }

        public string Title
        {
            set { title.Text = value; }
            get { return title.Text; }
        }

        public double Progress
        {
            set
            {
                double nw = value;
                // Values up to 1.0 are read as a fraction and scaled to percent, and larger values
                // are taken as percent already: 0.42 becomes 42, 1.0 becomes 100, and 75 stays 75.
                // The cell keeps a truncated int, so 0.427 is stored as 42.
                if (nw <= 1.0) nw *= 100;
                progress.Data = (int)(nw);
            }
            get
            {
                // Turns the stored percent back into a fraction, so after setting 75 this returns
                // 0.75.
                return (Convert.ToDouble(progress.Data)) / 100.0;
            }
        }

        public double Filesize
        {
            set 
            {
                // Only the first positive size is kept, and later assignments are ignored.
                if (_filesize <= 0)
                {
                    _filesize = value;
                    // Converts bytes to whole megabytes, truncated: 5,242,880 shows "5 MB" and
                    // 1,572,864 (1.5 MB) shows "1 MB".
                    int showMegabytes = ((int)(_filesize/1024.0/1024.0));
                    filesize.Text = showMegabytes.ToString() + " MB"; 
                }
            }
            get { return _filesize; }
        }

        public String ErrorToolTip
        {
            get { return imageStatus.ToolTipText; }
            set { imageStatus.ToolTipText = value; }
        }

        public DownloadItemState State
        {
            set
            {
                state = value;
                // Each branch sets the resume and option captions and enabled flags plus the
                // status text and icon. Paused, Cancelled and Failed leave Progress as it was.
                // ImportComplete sets it to 1.0, shown as 100, and the other branches reset it to
                // 0.
                if (state == DownloadItemState.Downloading)
                {
                    this.Progress = 0.0;
                    resume.Text = "Pause";
                    resume.Enabled = true;
                    option.Text = "Cancel";
                    option.Enabled = false;
                    imageStatus.Text = "Downloading";
                    imageStatus.Image = icons[SPACER_ICON_INDEX];
                }
                else if (state == DownloadItemState.Paused)
                {
                    resume.Text = "Resume";
                    resume.Enabled = true;
                    option.Text = "Cancel";
                    option.Enabled = true;
                    imageStatus.Text = "Paused";
                    imageStatus.Image = icons[SPACER_ICON_INDEX];
                }
                else if (state == DownloadItemState.QueuedForImport)
                {
                    this.Progress = 0.0;
                    resume.Text = "Pause";
                    resume.Enabled = false;
                    option.Text = "Cancel";
                    option.Enabled = false;
                    imageStatus.Text = "Queued";
                    imageStatus.Image = icons[SPACER_ICON_INDEX];
                }
                else if (state == DownloadItemState.QueuedForDownload)
                {
                    this.Progress = 0.0;
                    resume.Text = "Pause";
                    resume.Enabled = true;
                    option.Text = "Cancel";
                    option.Enabled = false;
                    imageStatus.Text = "Queued";
                    imageStatus.Image = icons[SPACER_ICON_INDEX];
                }
                else if (state == DownloadItemState.Importing)
                {
                    this.Progress = 0.0;
                    resume.Text = "Pause";
                    resume.Enabled = false;
                    option.Text = "Clear";
                    option.Enabled = false;
                    imageStatus.Text = "Importing";
                    imageStatus.Image = icons[SPACER_ICON_INDEX];
                }
                else if (state == DownloadItemState.ImportComplete)
                {
                    this.Progress = 1.0;
                    resume.Text = "Pause";
                    resume.Enabled = false;
                    option.Text = "Clear";
                    option.Enabled = true;
                    imageStatus.Text = "Complete";
                    imageStatus.Image = icons[TICK_ICON_INDEX];
                }
                else if (state == DownloadItemState.Cancelled)
                {
                    resume.Text = "Resume";
                    resume.Enabled = true;
                    option.Text = "Clear";
                    option.Enabled = true;
                    imageStatus.Text = "Cancelled";
                    imageStatus.Image = icons[SPACER_ICON_INDEX];
                }
                else if (state == DownloadItemState.Failed)
                {
                    resume.Text = "Resume";
                    resume.Enabled = true;
                    option.Text = "Clear";
                    option.Enabled = true;
                    imageStatus.Text = "Failed";
                    imageStatus.Image = icons[WARNING_ICON_INDEX];
                }
            }
            get { return state; }
        }

        public DownloadTableRow(Image[] icons)
        {
            Initialise(icons);
            // Initialise must run first because the cells are null until it creates them. This
            // array order fixes the column order: title, status, progress, size, resume, option.
            this.Cells.AddRange(new Cell[] { title, imageStatus, progress, filesize, resume, option });
        }

        private void Initialise(Image[] icons)
        {
            // The check runs before any field is assigned, and it needs exactly three images to
            // match the three icon indices.
            if (icons == null || icons.Length != 3) throw new InvalidOperationException("Each DownloadTableRow requires three icons to operate properly.");
            
            this.icons = icons;
            // Id starts empty rather than null.
            Id = String.Empty;
            title = new Cell();
            imageStatus = new Cell();
            // A new row shows the spacer until a state is set.
            imageStatus.Image = icons[SPACER_ICON_INDEX];
            progress = new Cell();
            filesize = new Cell();
            resume = new Cell();
            option = new Cell();
        }
    }
}

/*
 * Stores the remaining-time estimate as a TimeSpan and renders it into display text. Setting
 * TimeRemained to a new value raises its own notification and then rebuilds TimeRemainedText,
 * which raises a second notification when the text changes.
 */
using System;
using System.Linq;
using System.Text;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModels
{
    internal class TimeInfoViewModel : LibraryViewModel
    {
        #region Properties

        private TimeSpan timeRemained;
        public TimeSpan TimeRemained
        {
            get { return this.timeRemained; }
            set
            {
                if (this.timeRemained != value)
                {
                    this.timeRemained = value;
                    OnPropertyChanged("TimeRemained");
                    this.UpdateRemainedTimeText(this.timeRemained);
                }
            }
        }

        private string timeRemainedText;
        public string TimeRemainedText
        {
            get { return this.timeRemainedText; }
            set
            {
                if (this.timeRemainedText != value)
                {
                    this.timeRemainedText = value;
                    OnPropertyChanged("TimeRemainedText");
                }
            }
        }

        private void UpdateRemainedTimeText(TimeSpan time)
        {
            // TimeSpan.MinValue stands for no estimate yet and produces the estimating text;
            // exactly zero ticks clears the text.
            if (time == TimeSpan.MinValue)
            {
                this.TimeRemainedText = "estimating time for sync...";
                return;
            }
            if (time.Ticks == 0)
            {
                this.TimeRemainedText = string.Empty;
                return;
            }

            StringBuilder sb = new StringBuilder();
            sb.Append("estimated time: ");

            // Hours are the truncated TotalHours, and minutes are the leftover whole minutes, with
            // seconds dropped. For example, 5,430 seconds gives 1 hour and 90 − 60 = 30 minutes,
            // producing "estimated time: 1 hour, 30 minutes". 3,610 seconds gives "estimated time:
            // 1 hour", and 45 seconds gives "estimated time: less than 1 minute".
            int hour = (int)time.TotalHours;
            if (hour > 0)
            {
                sb.Append(hour);
                sb.Append(" hour");
                if (hour > 1)
                {
                    sb.Append("s");
                }
            }

            int minute = (int)time.TotalMinutes - 60 * hour;
            if (minute > 0)
            {
                if (hour > 0)
                {
                    sb.Append(", ");
                }
                sb.Append(minute);
                sb.Append(" minute");
                if (minute > 1)
                {
                    sb.Append("s");
                }
            }

            if (hour <= 0 && minute <= 0)
            {
                sb.Append("less than 1 minute");
            }

            this.TimeRemainedText = sb.ToString();
        }

        #endregion
    }
}

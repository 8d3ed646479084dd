/*
 * Pairs a message text with its Visibility for a view to bind. Visibility starts at Visible, the
 * enum's zero value, because no constructor sets it. Text compares by content, so reassigning the
 * same text raises no notification.
 */
using System.Windows;

namespace ElvaRia.LocalCache.Manager.ViewModels
{
    public class MessageViewModel :ViewModelBase
    {
        private string message;
        public string Message
        {
            get { return message; }
            set
            {
                if (message!=value)
                {
                    message = value;
                    OnPropertyChanged("Message");
                }
            }
        }

        private Visibility messageVisibility;
        public Visibility MessageVisibility
        {
            get { return messageVisibility; }
            set
            {
                if (messageVisibility!=value)
                {
                    messageVisibility = value;
                    OnPropertyChanged("MessageVisibility");
                }
            }
        }
        
    }
}

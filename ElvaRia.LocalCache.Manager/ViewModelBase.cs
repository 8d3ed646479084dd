using System.ComponentModel;

namespace ElvaRia.LocalCache.Manager
{
    namespace ViewModels
    {
        /// <summary>
        /// Base view model whose change notifications can be switched off through RaisingEvent.
        /// </summary>
        public abstract class ViewModelBase : INotifyPropertyChanged
        {
            public event PropertyChangedEventHandler PropertyChanged;

            private bool raisingEvent;

            /// <summary>
            /// Gets a value indicating whether this instance is raising events. So raising events is seen here
            /// as a property of the object (like visible, opacity, ...).
            /// </summary>
            /// <value>true, if this instance is raising events; otherwise, false.</value>
            public bool RaisingEvent
            {
                get { return raisingEvent; }
                set
                {
                    if (raisingEvent != value)
                    {
                        raisingEvent = value;
                    }
                }
            }

            /// <summary>
            /// Notifications are on by default.
            /// </summary>
            public ViewModelBase()
            {
                raisingEvent = true;
            }

            protected virtual void OnPropertyChanged(string propertyName)
            {
                // While notifications are off, changes are dropped, not queued. Bindings see them
                // only when the property is raised again.
                if (!RaisingEvent)
                {
                    return;
                }

                if (PropertyChanged != null)
                {
                    PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
                }
            }
        }
    }
}

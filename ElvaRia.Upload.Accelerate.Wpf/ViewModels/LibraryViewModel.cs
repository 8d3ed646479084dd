/*
 * Base for the view models, providing the PropertyChanged event and a helper that raises it for a
 * named property.
 */
using System.ComponentModel;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModels
{
    internal abstract class LibraryViewModel : INotifyPropertyChanged
    {
        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        #region Protected Methods

        /// <summary>
        /// With no subscribers this does nothing; the sender passed is always this instance.
        /// </summary>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion
    }
}

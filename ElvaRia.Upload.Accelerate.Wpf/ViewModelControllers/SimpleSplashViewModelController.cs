/*
 * Copies the Message property of the SplashContent service into a SimpleSplashViewModel. The
 * constructor subscribes to SplashContent's PropertyChanged event, and each Message change is
 * handed to DispatchUtil.Dispatch. The content's current Message is not copied at construction, so
 * the view model only receives values from changes raised after that point.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;

using ElvaRia.Upload.Accelerate.Wpf.ViewModels;
using ElvaRia.Upload.Components;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers
{
    internal class SimpleSplashViewModelController : IDisposable, IServiceProvider
    {
        private bool disposed;
        private ServiceContainer services;
        private ElvaRia.Upload.Accelerate.Wpf.ViewModels.SimpleSplashViewModel viewModel;

        #region IDisposable Members

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        #region IServiceProvider Members

        object IServiceProvider.GetService(Type serviceType)
        {
            if (this.services != null)
            {
                return this.services.GetService(serviceType);
            }

            return null;
        }

        #endregion

        #region Constructor / Destructor

        public SimpleSplashViewModelController(IServiceProvider parentProvider)
        {
            this.services = new ServiceContainer(parentProvider);
            // Created once here; GetViewModel returns this same instance on every call.
            this.viewModel = new ElvaRia.Upload.Accelerate.Wpf.ViewModels.SimpleSplashViewModel();

            SplashContent content = this.GetService<SplashContent>();
            content.PropertyChanged += content_PropertyChanged;
        }

        ~SimpleSplashViewModelController()
        {
            this.Dispose(false);
        }

        #endregion

        #region Protected Methods

        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                try
                {
                    this.services.Dispose();
                }
                catch
                {
                }

                this.disposed = true;
            }
        }

        #endregion

        #region ExternalInterface Methods

        public LibraryViewModel GetViewModel()
        {
            return this.viewModel;
        }

        #endregion

        #region Event Handlers

        private void content_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            SplashContent content = (SplashContent)sender;

            // Changes to any other SplashContent property are ignored.
            if (e.PropertyName == "Message")
            {
                // content.Message is read inside the dispatched action, so the view model gets the
                // value current when the action runs.
                DispatchUtil.Dispatch(() => { viewModel.Message = content.Message; });
            }
        }

        #endregion
    }
}

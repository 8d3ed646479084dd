/*
 * Keeps the SimpleSetting service and a SimpleSettingViewModel in two-way step for panel
 * visibility and the video upload option. Changes on the view model are written back to
 * SimpleSetting, and PropertyChanged events from SimpleSetting are pushed into the view model;
 * both directions go through DispatchUtil.Dispatch. A round trip stops at the view model, because
 * its setters raise PropertyChanged only when the value differs. The two SimpleSetting flags are
 * nullable, and null is read as false both in the constructor and in the handler.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;

using ElvaRia.Upload.Accelerate.Wpf.ViewModels;
using ElvaRia.Upload.Components;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers
{
    internal class SimpleSettingViewModelController : IDisposable, IServiceProvider
    {
        private bool disposed;
        private ServiceContainer services;
        private ElvaRia.Upload.Accelerate.Wpf.ViewModels.SimpleSettingViewModel viewModel;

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

        public SimpleSettingViewModelController(IServiceProvider parentProvider)
        {
            this.services = new ServiceContainer(parentProvider);
            // The view model starts with both values true from its constructor. Stored values are
            // copied in before the view model's handler is attached, with null read as false.
            this.viewModel = new ElvaRia.Upload.Accelerate.Wpf.ViewModels.SimpleSettingViewModel();

            SimpleSetting simpleSettings = this.GetService<SimpleSetting>();
            simpleSettings.PropertyChanged += simpleSettings_PropertyChanged;
            this.viewModel.IsSimpleSettingsPanelVisible = simpleSettings.IsSimpleSettingsEnabled == true;
            this.viewModel.IsVideoUploadOptionEnabled = simpleSettings.IsVideoUploadEnabled == true;
            // Because this handler is attached last, the two initial assignments above cause no
            // write-back to SimpleSetting.
            this.viewModel.PropertyChanged += viewModel_PropertyChanged;
        }

        ~SimpleSettingViewModelController()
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

        /// <summary>
        /// Returns the single instance made in the constructor.
        /// </summary>
        public LibraryViewModel GetViewModel()
        {
            return this.viewModel;
        }

        #endregion

        #region PrivateMethods

        /// <summary>
        /// Both helpers only pass a bool to the view model through DispatchUtil.Dispatch. The view
        /// model setter ignores a value equal to the one it already holds.
        /// </summary>
        private void UpdateSimpleSettingsPanelVisibility(bool visible)
        {
            DispatchUtil.Dispatch(() => { this.viewModel.IsSimpleSettingsPanelVisible = visible; });
        }

        private void UpdateUploadVideoOption(bool uploadVideoEnabled)
        {
            DispatchUtil.Dispatch(() => { this.viewModel.IsVideoUploadOptionEnabled = uploadVideoEnabled; });
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// The sender is cast to SimpleSettingViewModel. Its value is read inside the dispatched
        /// action, so the setting gets whatever the view model holds when that action runs.
        /// </summary>
        private void viewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            SimpleSetting simpleSettings = this.GetService<SimpleSetting>();
            ElvaRia.Upload.Accelerate.Wpf.ViewModels.SimpleSettingViewModel simpleSettingsViewModel = (ElvaRia.Upload.Accelerate.Wpf.ViewModels.SimpleSettingViewModel)sender;
            
            // Names are matched as literal strings and must equal the names SimpleSettingViewModel
            // passes to OnPropertyChanged. Any other name is ignored.
            if (e.PropertyName == "IsSimpleSettingsPanelVisible")
            {
                DispatchUtil.Dispatch(() =>
                {
                    simpleSettings.IsSimpleSettingsEnabled = simpleSettingsViewModel.IsSimpleSettingsPanelVisible;
                });
            }
            else if (e.PropertyName == "IsVideoUploadOptionEnabled")
            {
                DispatchUtil.Dispatch(() =>
                {
                    simpleSettings.IsVideoUploadEnabled = simpleSettingsViewModel.IsVideoUploadOptionEnabled;
                });
            }
        }

        /// <summary>
        /// Maps the nullable setting to a bool: true stays true, and false or null hides the panel
        /// or turns the option off. Other property names are ignored.
        /// </summary>
        private void simpleSettings_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            SimpleSetting simpleSettings = (SimpleSetting)sender;

            if (e.PropertyName == "IsSimpleSettingsEnabled")
            {
                // Null never equals true, so a null setting takes the else branch.
                if (simpleSettings.IsSimpleSettingsEnabled != null && simpleSettings.IsSimpleSettingsEnabled == true)
                {
                    this.UpdateSimpleSettingsPanelVisibility(true);
                }
                else
                {
                    this.UpdateSimpleSettingsPanelVisibility(false);
                }
            }
            else if (e.PropertyName == "IsVideoUploadEnabled")
            {
                // Same mapping as above: only a stored true enables the option.
                if (simpleSettings.IsVideoUploadEnabled != null && simpleSettings.IsVideoUploadEnabled == true)
                {
                    this.UpdateUploadVideoOption(true);
                }
                else
                {
                    this.UpdateUploadVideoOption(false);
                }
            }
        }

        #endregion
    }
}

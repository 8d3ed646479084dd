/*
 * Builds the main-window view model from a Parameter bundle and keeps its two message areas in
 * step with their message models. CreateViewModel composes an error message view model, a
 * notification message view model, and a library content view model obtained from
 * LibraryContentViewModelController with the category and the download and cancel commands. Each
 * message view model is registered with MessageViewModelDisplayer and stored against its message
 * model. A PropertyChanged subscription on each model forwards a Message change to the displayer,
 * which shows the text and later collapses it.
 */
using System;
using System.ComponentModel.Design;
using System.Windows;
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.LocalCache.Manager.Models;
using System.Collections.Generic;
using ElvaRia.LocalCache.Manager.ModelControllers;
using ElvaRia.LocalCache.Manager.ViewModels;
using System.ComponentModel;
using ElvaRia.Upload.Components;
using System.Windows.Controls;
using MahApps.Metro.Controls;

namespace ElvaRia.LocalCache.Manager.ViewModelControllers
{
    class MainViewViewModelController : IDisposable, IServiceProvider, IViewModelController
    {
        #region IDisposable members

        /// <summary>
        /// Set after the first Dispose call so the container is not disposed again by a later call
        /// or by the finalizer.
        /// </summary>
        private bool disposed;

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose (bool disposing)
        {
            if (!disposed)
            {
                try
                {
                    services.Dispose ();
                }
                catch
                {
                }

                disposed = true;
            }
        }

        #endregion

        #region IServiceProvider members

        object IServiceProvider.GetService (Type serviceType)
        {
            return (services != null) ? services.GetService (serviceType) : null;
        }

        #endregion

        ServiceContainer services = null;

        // Define from which model properties to calculate the displaying.
        public class Parameter
        {
            public LibraryCategory Category { get; set; }
            public ErrorMessage ErrorMsg { get; set; }
            public NotificationMessage NotificationMsg { get; set; }
            /// <summary>
            /// Both commands are passed unchanged into the library content controller's parameter
            /// as DownloadCommand and CancelCommand.
            /// </summary>
            public System.Windows.Input.ICommand DownloadSelectedVideosCommand { get; set; }
            public System.Windows.Input.ICommand CancelAllDownloadCommand { get; set; }
        }

        /// <summary>
        /// The view model from the latest CreateViewModel call; GetViewModel returns it whatever
        /// parameter it gets, and it is null before the first create.
        /// </summary>
        private MainViewViewModel _mainViewViewModel;
        /// <summary>
        /// Maps each message model to its view model, so a PropertyChanged handler can find the
        /// view model from its sender.
        /// </summary>
        private Dictionary<NotificationMessage, MessageViewModel> _notificationMessageViewModels;
        private Dictionary<ErrorMessage, MessageViewModel> _errorMessageViewModels;

        public MainViewViewModelController (IServiceProvider parentProvider)
        {
            services = new ServiceContainer (parentProvider);

            _notificationMessageViewModels = new Dictionary<NotificationMessage, MessageViewModel> ();
            _errorMessageViewModels = new Dictionary<ErrorMessage, MessageViewModel> ();
        }

        ~MainViewViewModelController ()
        {
            Dispose (false);
        }

        #region IViewModelController members

        ViewModelBase IViewModelController.CreateViewModel (object parameter)
        {
            Parameter para = (Parameter)parameter;
            // Each call builds a fresh view model and replaces the stored one. The message models
            // in the parameter must not have been passed before, because registering them uses
            // Dictionary.Add, which throws on an existing key.
            _mainViewViewModel = CreateViewModel(para);
            return _mainViewViewModel;
        }

        ViewModelBase IViewModelController.GetViewModel (object parameter)
        {
            return _mainViewViewModel;
        }
                
        /// <summary>
        /// Does nothing: the main view model and its message subscriptions stay in place.
        /// </summary>
        void IViewModelController.RemoveViewModel (object parameter)
        {
            
        }
        #endregion

        #region View Model

        private MainViewViewModel CreateViewModel(Parameter para)
        {
            var viewModel = new MainViewViewModel
            {
                ErrorMessageViewModel = CreateErrorMessageViewModel(para.ErrorMsg),
                MainLibraryContentViewModel = CreateLibraryContentViewModel(para),                
                NotificationViewModel = CreateNotificationMessageViewModel(para.NotificationMsg),                                
            };

            return viewModel;
        }

        /// <summary>
        /// Built through the LibraryContentViewModelController resolved from the services,
        /// translating this Parameter into that controller's own Parameter type.
        /// </summary>
        private LibraryContentViewModel CreateLibraryContentViewModel(Parameter para)
        {
            IViewModelController controller = this.GetService<LibraryContentViewModelController>();
            var parameter = new LibraryContentViewModelController.Parameter {
                CancelCommand = para.CancelAllDownloadCommand,
                Category = para.Category,
                DownloadCommand = para.DownloadSelectedVideosCommand                                
            };

            return (LibraryContentViewModel)controller.CreateViewModel(parameter);
        }

        #region Notification Message View Model

        /// <summary>
        /// Starts collapsed, so nothing shows until the model's Message changes. Registration with
        /// the displayer must come before any DisplayMessage call, since the displayer ignores view
        /// models it has not registered.
        /// </summary>
        private MessageViewModel CreateNotificationMessageViewModel(NotificationMessage model)
        {
            var viewModel = new MessageViewModel
            {
                MessageVisibility = Visibility.Collapsed
            };

            var messageViewModelDisplayer = this.GetService<MessageViewModelDisplayer>();
            messageViewModelDisplayer.Register(viewModel);
            _notificationMessageViewModels.Add(model, viewModel);

            // Subscribed after the map entry is added, so the handler's dictionary lookup finds
            // the view model.
            model.PropertyChanged += new PropertyChangedEventHandler(NotificationMessage_PropertyChanged);

            return viewModel;
        }

        private void NotificationMessageViewModelHandler_MessageChanged(NotificationMessage model)
        {
            MessageViewModelDisplayer messageVMDisplayer = this.GetService<MessageViewModelDisplayer>();
            // The displayer skips null, empty or unchanged text, so clearing the model's Message
            // leaves the last text in place until its timeout collapses it.
            messageVMDisplayer.DisplayMessage(_notificationMessageViewModels[model], model.Message);
        }

        private void NotificationMessage_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var notification = (NotificationMessage)sender;
            switch (e.PropertyName)
            {
                case "Message":
                    NotificationMessageViewModelHandler_MessageChanged(notification);
                    break;
                default:
                    break;
            }
        }
        #endregion

        #region Error Message View Model

        /// <summary>
        /// Same steps as CreateNotificationMessageViewModel, but kept in a separate map keyed by
        /// ErrorMessage.
        /// </summary>
        private MessageViewModel CreateErrorMessageViewModel(ErrorMessage model)
        {
            var viewModel = new MessageViewModel
            {
                MessageVisibility = Visibility.Collapsed
            };

            var messageViewModelDisplayer = this.GetService<MessageViewModelDisplayer>();
            messageViewModelDisplayer.Register(viewModel);
            _errorMessageViewModels.Add(model, viewModel);

            model.PropertyChanged += new PropertyChangedEventHandler(ErrorMessage_PropertyChanged);

            return viewModel;
        }

        private void ErrorMessageViewModelHandler_MessageChanged(ErrorMessage model)
        {
            MessageViewModelDisplayer messageVMDisplayer = this.GetService<MessageViewModelDisplayer>();
            messageVMDisplayer.DisplayMessage(_errorMessageViewModels[model], model.Message);
        }

        /// <summary>
        /// Only a Message change is forwarded; other properties of the error model are ignored.
        /// </summary>
        private void ErrorMessage_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var error = (ErrorMessage)sender;
            switch (e.PropertyName)
            {
                case "Message":
                    ErrorMessageViewModelHandler_MessageChanged(error);
                    break;
                default:
                    break;
            }
        }
        #endregion
        #endregion
    }
}

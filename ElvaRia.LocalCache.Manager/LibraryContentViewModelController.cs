/*
 * Builds the library content view model and then drives the visibility and text of its control
 * panel as the library tree and download queue change. CreateViewModel asks the category node
 * controller, resolved from the service container, for one category node view model for the
 * content tree and a second one for the control panel. It wraps them with an empty-content message
 * and keeps the result as the single current view model. Register subscribes to the content tree's
 * node, so that its IsVisible and IsCheckable changes switch between the tree and the empty
 * message and show the completion notice. UpdateControlPanelView and
 * UpdateControlPanelSummaryMessage are called from outside and write to that stored view model, so
 * CreateViewModel must have run first.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.Resources;
using ElvaRia.LocalCache.Manager.ViewModels;
using ElvaRia.Upload.Components;

namespace ElvaRia.LocalCache.Manager
{
    namespace ViewModelControllers
    {
        /// <summary>
        /// Serves as a service provider for child controllers by forwarding to its own
        /// ServiceContainer, which falls back to the parent provider passed to the constructor when
        /// a service is not registered locally.
        /// </summary>
        public class LibraryContentViewModelController : IDisposable, IServiceProvider, IViewModelController
        {
            /// <summary>
            /// Set once the container has been disposed, so repeated Dispose calls do nothing.
            /// </summary>
            private bool disposed;
            private ServiceContainer services;

            /// <summary>
            /// Holds the view model from the most recent CreateViewModel call; every update method
            /// below reads it, and a later CreateViewModel call replaces it.
            /// </summary>
            private LibraryContentViewModel _libraryContentViewModel;
            private HashSet<LibraryCategoryNodeViewModel> _categoryNodeViewModels; //there are more than one viewmodel created from same category model as weak reference is used in data binding. Otherwise, it was garget collected and lost binding
            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            /// <summary>
            /// Disposes the service container at most once; any exception from the container is
            /// swallowed, so disposal, including from the finalizer, still sets the flag.
            /// </summary>
            protected virtual void Dispose(bool disposing)
            {
                if (!disposed)
                {
                    try
                    {
                        services.Dispose();
                    }
                    catch
                    {
                    }

                    disposed = true;
                }
            }


            /// <summary>
            /// Forwards to the container, so services not added here are looked up in the parent
            /// provider; returns null rather than throwing when there is no container.
            /// </summary>
            object IServiceProvider.GetService(Type serviceType)
            {
                if (services != null)
                {
                    return services.GetService(serviceType);
                }

                return null;
            }

            /// <summary>
            /// The parameter must be a Parameter instance or the cast throws; the new view model's
            /// category node is registered for property change handling before it is returned.
            /// </summary>
            ViewModelBase IViewModelController.CreateViewModel(object parameter)
            {
                var para = (Parameter) parameter;
                _libraryContentViewModel = CreateViewModel(para);
                Register(para, _libraryContentViewModel);
                return _libraryContentViewModel;
            }

            /// <summary>
            /// The parameter is cast but not otherwise used; the last created view model is
            /// returned, or null before any creation.
            /// </summary>
            ViewModelBase IViewModelController.GetViewModel(object parameter)
            {
                var para = (Parameter) parameter;
                return GetViewModel(para);
            }

            void IViewModelController.RemoveViewModel(object parameter)
            {
                throw new NotImplementedException();
            }

            public LibraryContentViewModelController(IServiceProvider parentProvider)
            {
                services = new ServiceContainer(parentProvider);
                _categoryNodeViewModels = new HashSet<LibraryCategoryNodeViewModel>();
            }

            ~LibraryContentViewModelController()
            {
                Dispose(false);
            }

            /// <summary>
            /// Two distinct category node view models are requested for the same category: one for
            /// the content tree here and one for the control panel's root node. Only this first one
            /// is later passed to Register, so property changes on the control panel's node are not
            /// observed by this controller.
            /// </summary>
            private LibraryContentViewModel CreateViewModel(Parameter para)
            {
                IViewModelController cnvmController = this.GetService<LibraryCategoryNodeViewModelController>();
                var cnViewModel =
                    (LibraryCategoryNodeViewModel)
                        cnvmController.CreateViewModel(new LibraryCategoryNodeViewModelController.Parameter() {Category = para.Category});

                LibraryControlPanelViewModel cpViewModel = CreateControlPanelViewModel(para);
                // Shown in place of the tree when the root node reports that it is not visible.
                var emptyContentViewModel = new MessageViewModel() {Message = TextStrings.EmptyContentText};
                var libraryContentViewModel = new LibraryContentViewModel()
                {
                    CategoryNodeViewModel = cnViewModel,
                    ControlPanelViewModel = cpViewModel,
                    LibraryContentEmptyMessageViewModel = emptyContentViewModel
                };

                return libraryContentViewModel;
            }

            private LibraryContentViewModel GetViewModel(Parameter para)
            {
                return _libraryContentViewModel;
            }

            /// <summary>
            /// Attaches the handler at most once per category node view model, so registering the
            /// same node again does not add a second subscription; the set also keeps the node for
            /// UpdateControlPanelView.
            /// </summary>
            private void Register(Parameter para, LibraryContentViewModel viewModel)
            {
                if (!_categoryNodeViewModels.Contains(viewModel.CategoryNodeViewModel))
                {
                    _categoryNodeViewModels.Add(viewModel.CategoryNodeViewModel);
                    viewModel.CategoryNodeViewModel.PropertyChanged += RootCategoryNodeViewModel_PropertyChanged;
                }
            }

            public void UpdateControlPanelView(bool startup, int downloadQueueSize)
            {
                // Takes a node from the registered set; with a single registered node this is the
                // content tree's root node, and with none it is null.
                var rootCnViewModel = _categoryNodeViewModels.FirstOrDefault();

                // At startup the layout depends on how many tree nodes are checkable; afterwards
                // it depends on the queue size and the root's own checkable state.
                if (startup)
                {
                    if (rootCnViewModel != null)
                    {
                        // For example, a tree with three nodes of which one is checkable gives a
                        // count of 1, so the start button is shown and the summary area stays
                        // collapsed.
                        int count = rootCnViewModel.LibraryTreeNodeViewModels.Where(tnvm => tnvm.IsCheckable).Count();
                        if (count > 0)
                        {
                            _libraryContentViewModel.ControlPanelViewModel.StartCommandViewModelVisibility = Visibility.Visible;
                            _libraryContentViewModel.ControlPanelViewModel.SummaryMessageAndStopCommandVisibility =
                                Visibility.Collapsed;
                            _libraryContentViewModel.ControlPanelViewModel.StopCommandViewModelVisibility = Visibility.Visible;
                        }
                        else
                        {
                            string noVideoNoticeText = "No videos are eligible for local cache download.";
                            _libraryContentViewModel.ControlPanelViewModel.StartCommandViewModelVisibility = Visibility.Collapsed;
                            _libraryContentViewModel.ControlPanelViewModel.SummaryMessageAndStopCommandVisibility = Visibility.Visible;
                            // Hidden, unlike Collapsed, keeps the stop button's layout space;
                            // because the button is no longer Visible,
                            // UpdateControlPanelSummaryMessage will not overwrite the notice set
                            // below.
                            _libraryContentViewModel.ControlPanelViewModel.StopCommandViewModelVisibility = Visibility.Hidden;
                            _libraryContentViewModel.ControlPanelViewModel.ContentSummaryMessage = noVideoNoticeText;
                        }
                    }
                }
                else
                {
                    // A non-empty queue means downloads are in progress: the start button gives
                    // way to the summary area and stop button, and any earlier notice is cleared
                    // so progress messages can fill it.
                    if (downloadQueueSize > 0)
                    {
                        _libraryContentViewModel.ControlPanelViewModel.StartCommandViewModelVisibility = Visibility.Collapsed;
                        _libraryContentViewModel.ControlPanelViewModel.SummaryMessageAndStopCommandVisibility = Visibility.Visible;
                        _libraryContentViewModel.ControlPanelViewModel.StopCommandViewModelVisibility = Visibility.Visible;
                        _libraryContentViewModel.ControlPanelViewModel.ContentSummaryMessage = string.Empty;
                    }
                    else
                    {
                        // With an empty queue, a root that is no longer checkable means nothing is
                        // left to download; otherwise the panel returns to the layout with the
                        // start button.
                        if (!rootCnViewModel.IsCheckable)
                        {
                            string completeNoticeText = "All videos have their local cache downloaded.";
                            _libraryContentViewModel.ControlPanelViewModel.StartCommandViewModelVisibility = Visibility.Collapsed;
                            _libraryContentViewModel.ControlPanelViewModel.SummaryMessageAndStopCommandVisibility = Visibility.Visible;
                            _libraryContentViewModel.ControlPanelViewModel.StopCommandViewModelVisibility = Visibility.Hidden;
                            _libraryContentViewModel.ControlPanelViewModel.ContentSummaryMessage = completeNoticeText;
                        }
                        else
                        {
                            _libraryContentViewModel.ControlPanelViewModel.StartCommandViewModelVisibility = Visibility.Visible;
                            _libraryContentViewModel.ControlPanelViewModel.SummaryMessageAndStopCommandVisibility = Visibility.Collapsed;
                            _libraryContentViewModel.ControlPanelViewModel.StopCommandViewModelVisibility = Visibility.Visible;
                        }
                    }
                }
            }

            /// <summary>
            /// Progress text is accepted only while the stop button is Visible, so in the two
            /// notice states where it is Hidden the notice stays. For example, after the completion
            /// notice, a call with a progress string leaves the notice unchanged.
            /// </summary>
            public void UpdateControlPanelSummaryMessage(string message)
            {
                if (_libraryContentViewModel.ControlPanelViewModel.StopCommandViewModelVisibility == Visibility.Visible)
                {
                    _libraryContentViewModel.ControlPanelViewModel.ContentSummaryMessage = message;
                }
            }

            /// <summary>
            /// Builds the panel in its initial state, with the start button shown and the summary
            /// area collapsed. Both buttons pass the root category as command parameter, so the
            /// download and cancel commands act on the whole tree.
            /// </summary>
            private LibraryControlPanelViewModel CreateControlPanelViewModel(Parameter para)
            {
                IViewModelController cnvmController = this.GetService<LibraryCategoryNodeViewModelController>();
                Models.LibraryCategory rootCategory = para.Category;
                var cnViewModel =
                    (LibraryCategoryNodeViewModel)
                        cnvmController.CreateViewModel(new LibraryCategoryNodeViewModelController.Parameter() {Category = rootCategory});

                return new LibraryControlPanelViewModel()
                {
                    RootCategoryNodeViewModel = cnViewModel,
                    SelectAllText = "Select All",
                    StartCommandViewModel = new ButtonViewModel()
                    {
                        Command = para.DownloadCommand,
                        CommandParameter = rootCategory,
                        Text = TextStrings.DownloadSelectedVideosCommandText
                    },
                    StartCommandViewModelVisibility = Visibility.Visible,
                    SummaryMessageAndStopCommandVisibility = Visibility.Collapsed,
                    StopCommandViewModel = new ButtonViewModel()
                    {
                        Command = para.CancelCommand,
                        CommandParameter = rootCategory,
                        Text = TextStrings.CancelAllDownloadCommandText
                    },
                    StopCommandViewModelVisibility = Visibility.Visible
                };
            }
            /// <summary>
            /// Keeps the tree view and the empty-content message mutually exclusive, driven by the
            /// root node's IsVisible value.
            /// </summary>
            private void RootCategoryNodeViewModelHandler_IsVisibleChanged(LibraryCategoryNodeViewModel cnViewModel)
            {
                if (cnViewModel.IsVisible)
                {
                    _libraryContentViewModel.LibraryContentTreeViewVisibility = Visibility.Visible;
                    _libraryContentViewModel.LibraryContentEmptyMessageViewModelVisibility = Visibility.Collapsed;
                }
                else
                {
                    _libraryContentViewModel.LibraryContentTreeViewVisibility = Visibility.Collapsed;
                    _libraryContentViewModel.LibraryContentEmptyMessageViewModelVisibility = Visibility.Visible;
                }
            }

            /// <summary>
            /// Reacts only when the root becomes non-checkable, showing the same completion state
            /// as UpdateControlPanelView; a change back to checkable is not handled here and waits
            /// for the next UpdateControlPanelView call.
            /// </summary>
            private void RootCategoryNodeViewModelHandler_IsCheckableChanged(LibraryCategoryNodeViewModel cnViewModel)
            {
                if (!cnViewModel.IsCheckable)
                {
                    string completeNoticeText = "All videos have their local cache downloaded.";
                    _libraryContentViewModel.ControlPanelViewModel.StartCommandViewModelVisibility = Visibility.Collapsed;
                    _libraryContentViewModel.ControlPanelViewModel.SummaryMessageAndStopCommandVisibility = Visibility.Visible;
                    _libraryContentViewModel.ControlPanelViewModel.StopCommandViewModelVisibility = Visibility.Hidden;
                    _libraryContentViewModel.ControlPanelViewModel.ContentSummaryMessage = completeNoticeText;
                }
            }

            /// <summary>
            /// The sender is a registered category node view model; property names other than the
            /// two below are ignored.
            /// </summary>
            private void RootCategoryNodeViewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
            {
                var cnViewModel = (LibraryCategoryNodeViewModel) sender;
                switch (e.PropertyName)
                {
                    case "IsVisible":
                        RootCategoryNodeViewModelHandler_IsVisibleChanged(cnViewModel);
                        break;

                    case "IsCheckable":
                        RootCategoryNodeViewModelHandler_IsCheckableChanged(cnViewModel);
                        break;
                }
            }


            /// <summary>
            /// Input to CreateViewModel: the category is the tree's root, and the two commands are
            /// bound to the start and stop buttons.
            /// </summary>
            public class Parameter
            {
                public ICommand DownloadCommand { get; set; }
                public ICommand CancelCommand { get; set; }
                public Models.LibraryCategory Category { get; set; }
            }
        }
    }
}

/*
 * Creates and tracks one tree-node view model per library video, keyed by the video's Id, and
 * keeps each node and its video model in step in both directions. CreateViewModel, through the
 * IViewModelController interface, reuses an existing node or builds and registers a new one.
 * Registering subscribes to PropertyChanged on both the video and the node, and RemoveViewModel
 * undoes those subscriptions. A change of the video's Selected flag flows into the node's
 * IsChecked, and a change of IsChecked flows back into Selected. Those changes, like IsCheckable
 * and IsVisible changes, are then pushed on to the parent category node through
 * LibraryCategoryNodeViewModelController.
 */
using System;
using System.ComponentModel.Design;
using System.Windows;
using ElvaRia.LocalCache.Manager.Controllers;
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.ModelControllers;
using System.Collections.Generic;
using ElvaRia.LocalCache.Manager.ViewModels;
using System.ComponentModel;
using ElvaRia.Upload.Components;

namespace ElvaRia.LocalCache.Manager.ViewModelControllers
{
    // A Data Displayer for displaying the selection state of a library video.
    public class LibraryVideoNodeViewModelController : IDisposable, IServiceProvider, IViewModelController
    {
        #region IDisposable members

        /// <summary>
        /// Set after the first Dispose call so that later calls, including the one from the
        /// finalizer, do not dispose the container again.
        /// </summary>
        private bool disposed;

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                try
                {
                    // Any exception from releasing the container is swallowed, so disposal always
                    // goes on to mark the object disposed.
                    services.Dispose();
                }
                catch
                {
                }

                disposed = true;
            }
        }

        #endregion

        #region IServiceProvider members

        /// <summary>
        /// Delegates to the container, which falls back to the parent provider given to the
        /// constructor for types it does not hold itself.
        /// </summary>
        object IServiceProvider.GetService(Type serviceType)
        {
            return (services != null) ? services.GetService(serviceType) : null;
        }

        #endregion

        ServiceContainer services = null;

        // Define from which model properties to calculate the displaying.
        public class Parameter
        {
            /// <summary>
            /// The video whose Id selects the node; the interface methods cast their parameter to
            /// this type, so any other object fails the cast.
            /// </summary>
            public LibraryVideo Video { get; set; }
        }

        // Map between LibraryVideo(VideoID) and the LibraryVideoNodeViewModel.
        private Dictionary<int, LibraryVideoNodeViewModel> _videoNodeViewModels;
        // All registered LibraryVideo.
        private HashSet<LibraryVideo> _registeredVideos;

        public LibraryVideoNodeViewModelController(IServiceProvider parentProvider)
        {
            // Child container whose lookups fall back to parentProvider, so the sibling
            // controllers and the download manager can be resolved from here.
            services = new ServiceContainer(parentProvider);

            _videoNodeViewModels = new Dictionary<int, LibraryVideoNodeViewModel>();
            _registeredVideos = new HashSet<LibraryVideo>();
        }

        ~LibraryVideoNodeViewModelController()
        {
            Dispose(false);
        }

        #region IViewModelController members

        /// <summary>
        /// Returns the node already mapped to the video's Id, or builds one and registers it.
        /// Repeated calls for the same video therefore yield the same instance and never reach
        /// Dictionary.Add with a key already present.
        /// </summary>
        ViewModelBase IViewModelController.CreateViewModel(object parameter)
        {
            Parameter para = (Parameter)parameter;
            var vnViewModel = GetViewModel(para);
            if (vnViewModel == null)
            {
                vnViewModel = CreateViewModel(para);
                Register(para, vnViewModel);
            }
            return vnViewModel;
        }

        ViewModelBase IViewModelController.GetViewModel(object parameter)
        {
            Parameter para = (Parameter)parameter;
            return GetViewModel(para);
        }

        /// <summary>
        /// Unregistering only when a node exists keeps Unregister's dictionary indexer from
        /// throwing for videos that were never registered.
        /// </summary>
        void IViewModelController.RemoveViewModel(object parameter)
        {
            Parameter para = (Parameter)parameter;
            var vnViewModel = GetViewModel(para);
            if (vnViewModel != null)
            {
                Unregister(para);
            }
        }

        #endregion

        /// <summary>
        /// The node for videoId must already exist, because the dictionary indexer throws
        /// KeyNotFoundException otherwise; the node itself, not the video model, is handed to the
        /// download manager.
        /// </summary>
        public void AddToDownloadQueue(int videoId, bool retry)
        {
            VideoDownloadManager downloadManager = this.GetService<VideoDownloadManager>();
            downloadManager.AddNewDownloadJob(_videoNodeViewModels[videoId], retry);                    
        }

        public void CancelDownloadJob(int videoId)
        {
            VideoDownloadManager downloadManager = this.GetService<VideoDownloadManager>();
            downloadManager.CancelJob(_videoNodeViewModels[videoId]);
        }

        #region View Model

        /// <summary>
        /// Builds an unchecked, unexpanded node whose enabled, visible and checkable state comes
        /// from ILibraryTreeNodeDisplayController. The checkable answer can be null: checkbox
        /// visibility receives the raw value, while the node's IsCheckable is true only when that
        /// answer is exactly true. No handlers are attached yet, so these starting values trigger
        /// none of this controller's reactions.
        /// </summary>
        private LibraryVideoNodeViewModel CreateViewModel(Parameter para)
        {
            var video = para.Video;

            var displayController = this.GetService<ILibraryTreeNodeDisplayController>();
            var isCheckable = displayController.IsCheckable(video);

            var viewModel = new LibraryVideoNodeViewModel {
                CheckboxVisibility = TextUtil.GetCheckboxVisibility(isCheckable),
                ErrorMessage = string.Empty,
                IsCheckable = isCheckable == true,
                IsChecked = false,
                IsEnabled = displayController.IsEnabled(video),
                IsVideo = video.IsVideoObject,            
                IsExpanded = false,
                IsVisible = displayController.IsVisible(video),
                LibraryTreeNodeBaseData = video,
                Message = TextUtil.GetMessage(video),
                Progress = 0,
                ProgressVisibility = Visibility.Collapsed,
                Title = video.Title,                                                
                CurrentState = JobState.None,
                ParentController = this
            };

            // GetSortingTag runs on the fully initialised node, so any property it reads already
            // holds its starting value.
            viewModel.SortingTag = viewModel.GetSortingTag();

            return viewModel;
        }

        /// <summary>
        /// Looks up by video Id only, so two LibraryVideo objects with the same Id share one node.
        /// </summary>
        private LibraryVideoNodeViewModel GetViewModel(Parameter para)
        {
            var video = para.Video;
            var id = video.Id;
            if (_videoNodeViewModels.ContainsKey(id))
                return _videoNodeViewModels[id];
            return null;
        }

        private void Register(Parameter para, LibraryVideoNodeViewModel vnViewModel)
        {
            var video = para.Video;
            var id = video.Id;

            // Throws if the Id is already mapped; the interface CreateViewModel checks
            // GetViewModel first so this is not reached twice for one Id.
            _videoNodeViewModels.Add(id, vnViewModel);

            // The set keeps the same video object from being subscribed twice, which would run
            // VideoModel_PropertyChanged twice per change.
            if (!_registeredVideos.Contains(video))
            {
                _registeredVideos.Add(video);
                video.PropertyChanged += new PropertyChangedEventHandler(VideoModel_PropertyChanged);
            }
            vnViewModel.PropertyChanged += new PropertyChangedEventHandler(VideoNodeViewModel_PropertyChanged);
        }

        private void Unregister(Parameter para)
        {
            var video = para.Video;
            var id = video.Id;
            var vnViewModel = _videoNodeViewModels[id];

            // Removing a newly built delegate works because delegates for the same method and
            // target compare equal.
            vnViewModel.PropertyChanged -= new PropertyChangedEventHandler(VideoNodeViewModel_PropertyChanged);
            if (_registeredVideos.Contains(video))
            {
                video.PropertyChanged -= new PropertyChangedEventHandler(VideoModel_PropertyChanged);
                _registeredVideos.Remove(video);
            }

            _videoNodeViewModels.Remove(id);
        }

        /// <summary>
        /// Mirrors a change of the video's Selected flag onto the node's IsChecked, but only for
        /// nodes that are visible, enabled and checkable; for any other node the checkbox is left
        /// as it is. When the value really changes, the parent category found by model.ParentId
        /// recomputes its own checked state.
        /// </summary>
        private void UpdateAfterModelSelected(LibraryVideo model)
        {
            var id = model.Id;
            if (!_videoNodeViewModels.ContainsKey(id))
                return;

            var vnViewModel = _videoNodeViewModels[id];

            if (!vnViewModel.IsVisible)
                return;

            if (!vnViewModel.IsEnabled) 
                return;

            if (!vnViewModel.IsCheckable)
                return;

            // The inequality test ends the round trip: setting IsChecked raises the node's change,
            // and UpdateAfterViewModelIsChecked then finds Selected already equal and writes
            // nothing back.
            if (vnViewModel.IsChecked != model.Selected)
            {
                vnViewModel.IsChecked = model.Selected;
                var libraryNodeVMController = this.GetService<LibraryCategoryNodeViewModelController>();
                libraryNodeVMController.RefreshCategoryNodeIsCheckedState(model.ParentId);                
            }
        }

        private void VideoModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var video = (LibraryVideo)sender;

            switch (e.PropertyName)
            {
                case "Selected":
                    UpdateAfterModelSelected(video);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Reverse direction of UpdateAfterModelSelected: copies the node's IsChecked into the
        /// video's Selected and refreshes the parent category, only when the two differ. Handed to
        /// UpdateIsChecked as its callback.
        /// </summary>
        private void UpdateAfterViewModelIsChecked(LibraryVideoNodeViewModel vnViewModel)
        {
            var video = (LibraryVideo)vnViewModel.LibraryTreeNodeBaseData;

            if (video.Selected != vnViewModel.IsChecked)
            {
                video.Selected = vnViewModel.IsChecked;

                var libraryNodeVMController = this.GetService<LibraryCategoryNodeViewModelController>();
                libraryNodeVMController.RefreshCategoryNodeIsCheckedState(video.ParentId);
            }            
        }

        /// <summary>
        /// Recomputes checkbox visibility from the node's new IsCheckable and asks the parent
        /// category to recompute whether it is checkable.
        /// </summary>
        private void VideoNodeViewModelHandler_IsCheckableChanged(LibraryVideoNodeViewModel vnViewModel)
        {
            bool? isCheckable = vnViewModel.IsCheckable;
            vnViewModel.CheckboxVisibility = TextUtil.GetCheckboxVisibility(isCheckable);

            int categoryId = ((LibraryVideo)vnViewModel.LibraryTreeNodeBaseData).ParentId;
            var libraryNodeVMController = this.GetService<LibraryCategoryNodeViewModelController>();
            libraryNodeVMController.RefreshCategoryNodeIsCheckableState(categoryId);
        }

        /// <summary>
        /// Propagates visibility upward: a node that becomes visible makes its parent category
        /// visible, while a node that becomes hidden hides the category only if no child in
        /// LibraryTreeNodeViewModels is still visible. For example, with three children of which
        /// two are already hidden, hiding the third finds no visible child and collapses the
        /// category.
        /// </summary>
        private void VideoNodeViewModelHandler_IsVisibleChanged(LibraryVideoNodeViewModel vnViewModel)
        {
            IModelController category_controller = this.GetService<LibraryCategoryController>();
            IViewModelController libraryNodeVM_Controller = this.GetService<LibraryCategoryNodeViewModelController>();

            var video = (LibraryVideo)vnViewModel.LibraryTreeNodeBaseData;
            var parent_category_id = video.ParentId;

            // The category model is fetched by the video's ParentId and then used to find the
            // existing category node; GetViewModel is called, so no category node is created here.
            var category = (LibraryCategory)category_controller.GetModel(new LibraryCategoryController.Parameter { Id = parent_category_id });
            var categoryVM = (LibraryCategoryNodeViewModel)libraryNodeVM_Controller.GetViewModel(new LibraryCategoryNodeViewModelController.Parameter{ Category = category });

            if (vnViewModel.IsVisible)
            {
                if (!categoryVM.IsVisible)
                    categoryVM.IsVisible = true;
            }
            else
            {
                if (categoryVM.IsVisible)
                {
                    var allChildLibraryNodeViewModelInvisible = true;
                    foreach (var v in categoryVM.LibraryTreeNodeViewModels)
                    {
                        if (v.IsVisible)
                        {
                            allChildLibraryNodeViewModelInvisible = false;
                            break;
                        }
                    }
                    if (allChildLibraryNodeViewModelInvisible)
                        categoryVM.IsVisible = false;
                }
            }
        }

        /// <summary>
        /// Resets the download-related display after a check change. The status message is
        /// recomputed only for videos not yet downloaded, while the error text and the cancel and
        /// retry icons are cleared for every video and the download icon is recomputed from the
        /// video.
        /// </summary>
        private void UpdateVideoNodeState(LibraryVideoNodeViewModel vnViewModel)
        {
            var video = (LibraryVideo)vnViewModel.LibraryTreeNodeBaseData;

            if (!video.Downloaded)
            {
                // Update the status.
                vnViewModel.Message = TextUtil.GetMessage(video);
            }
            
            vnViewModel.ErrorMessage = string.Empty;
            vnViewModel.CancelIconVisibility = Visibility.Collapsed;
            vnViewModel.RetryVisibility = Visibility.Collapsed;
            vnViewModel.DownloadIconVisibility = TextUtil.GetDownloadIconVisibility(video);                                    
        }

        private void VideoNodeViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var vnViewModel = (LibraryVideoNodeViewModel)sender;

            switch (e.PropertyName)
            {
                case "IsChecked":
                    // The node's display state is reset after UpdateIsChecked has been given the
                    // write-back callback.
                    vnViewModel.UpdateIsChecked(UpdateAfterViewModelIsChecked);
                    UpdateVideoNodeState(vnViewModel);
                    break;

                case "IsCheckable":
                    VideoNodeViewModelHandler_IsCheckableChanged(vnViewModel);
                    break;

                case "IsVisible":
                    VideoNodeViewModelHandler_IsVisibleChanged(vnViewModel);
                    break;

                default:
                    break;
            }
        }
        #endregion
    }
}

/*
 * Keeps one node view model per library category id, creating it on first request and reusing it
 * afterwards, and wires each node to change events so the category tree stays in step with its
 * models. Callers pass a Parameter through IViewModelController. CreateViewModel registers the new
 * node, which subscribes to the node's PropertyChanged, its child collection, and the category's
 * subcategory and video collections. When categories or videos are added to a model, child node
 * view models are built by controllers resolved from the service container and appended to the
 * parent node. A change to IsChecked is pushed down to the children and the checked state is then
 * recomputed up the parent chain; changes to IsVisible and IsCheckable are passed up to the
 * parent.
 */
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.LocalCache.Manager.ModelControllers;
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.ViewModels;
using ElvaRia.Upload.Components;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Linq;


namespace ElvaRia.LocalCache.Manager.ViewModelControllers
{
    class LibraryCategoryNodeViewModelController
        : IDisposable, IServiceProvider, IViewModelController
    {
        /// <summary>
        /// Key passed to the IViewModelController methods; only Category.Id is used for lookup, so
        /// two Parameter objects whose categories share an Id reach the same view model.
        /// </summary>
        public class Parameter
        {
            public LibraryCategory Category { get; set; }
        }


        /// <summary>
        /// Set once Dispose(bool) has run, so the container is disposed at most once.
        /// </summary>
        private bool disposed = false;
        /// <summary>
        /// Created in the constructor with the parent provider, so types not registered here are
        /// looked up in the parent provider.
        /// </summary>
        ServiceContainer services;

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The container is disposed on both the Dispose and the finalizer paths. Any exception is
        /// swallowed, so disposed is still set.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (false == disposed)
            {
                try
                {
                    services.Dispose();
                }
                catch { }

                disposed = true;
            }
        }

        /// <summary>
        /// Forwards to the container; the null check only matters if services was never assigned.
        /// </summary>
        object IServiceProvider.GetService(Type serviceType)
        {
            if (null != services)
                return services.GetService(serviceType);

            return null;
        }

        /// <summary>
        /// Node view models keyed by category Id; entries are added in Register and removed in
        /// Unregister.
        /// </summary>
        Dictionary<int, LibraryCategoryNodeViewModel> _categoryNodeViewModels;
        /// <summary>
        /// Categories whose LibraryCategories and LibraryVideos collections are currently
        /// subscribed, so the handlers are attached at most once per category.
        /// </summary>
        HashSet<LibraryCategory> _registeredCategories;

        /// <summary>
        /// Returns the existing node for the category Id if there is one; otherwise it builds and
        /// registers a new one. Repeated calls for the same Id give the same instance. The cast
        /// throws if parameter is not a Parameter.
        /// </summary>
        ViewModelBase IViewModelController.CreateViewModel(object parameter)
        {
            var para = (Parameter)parameter;

            var viewModel = GetViewModel(para);
            if (null == viewModel)
            {
                viewModel = CreateViewModel(para);
                Register(para, viewModel);
            }

            return viewModel;
        }

        ViewModelBase IViewModelController.GetViewModel(object parameter)
        {
            var para = (Parameter)parameter;

            return GetViewModel(para);
        }

        /// <summary>
        /// Unregister indexes the dictionary directly, so it is called only after the node is known
        /// to exist; an unknown Id does nothing.
        /// </summary>
        void IViewModelController.RemoveViewModel(object parameter)
        {
            var para = (Parameter)parameter;

            var viewModel = GetViewModel(para);
            if (null != viewModel)
            {
                Unregister(para);
            }
        }

        public LibraryCategoryNodeViewModelController(IServiceProvider parentProvider)
        {
            services = new ServiceContainer(parentProvider);
            _categoryNodeViewModels = new Dictionary<int, LibraryCategoryNodeViewModel>();
            _registeredCategories = new HashSet<LibraryCategory>();
        }

        ~LibraryCategoryNodeViewModelController()
        {
            Dispose(false);
        }

        /// <summary>
        /// Recomputes this node's checked state from its children, passing RefreshIsCheckedState to
        /// UpdateIsChecked. It then repeats for each ancestor while ParentId is zero or more. For
        /// example, node 5 with parent 2, whose parent 0 has ParentId -1, refreshes 5, 2 and 0. The
        /// walk stops early at any Id that has no registered node.
        /// </summary>
        public void RefreshCategoryNodeIsCheckedState(int categoryId)
        {
            if (false == _categoryNodeViewModels.ContainsKey(categoryId))
            {
                return;
            }

            var viewModel = _categoryNodeViewModels[categoryId];

            viewModel.UpdateIsChecked(RefreshIsCheckedState);

            var parentId = ((LibraryCategory)viewModel.LibraryTreeNodeBaseData).ParentId;
            if (parentId >= 0)
                RefreshCategoryNodeIsCheckedState(parentId);
        }

        /// <summary>
        /// A null result from the display controller counts as not checkable. Setting IsCheckable
        /// goes through CategoryNodeViewModel_PropertyChanged if the node raises PropertyChanged.
        /// </summary>
        public void RefreshCategoryNodeIsCheckableState(int categoryId)
        {
            if (!_categoryNodeViewModels.ContainsKey(categoryId))
                return;

            var viewModel = _categoryNodeViewModels[categoryId];
            var category = (LibraryCategory)viewModel.LibraryTreeNodeBaseData;

            var displayController = this.GetService<ILibraryTreeNodeDisplayController>();

            var isCheckableFromCategory = displayController.IsCheckable(category);
            viewModel.IsCheckable = isCheckableFromCategory ?? false;
        }

        /// <summary>
        /// Works out a three-state value from the children. Only children that are visible, enabled
        /// and checkable are counted. hasTrue stays true while every counted child is checked, and
        /// hasFalse stays true while every counted child is unchecked. For example, children true
        /// then false clear both flags, so the result is null. Any null child gives null at once.
        /// With no counted children both flags stay true, and the result is true.
        /// </summary>
        private void RefreshIsCheckedState(LibraryCategoryNodeViewModel cnViewModel)
        {
            var hasUndeterminedState = false;
            var hasTrue = true;
            var hasFalse = true;

            foreach (var viewModel in cnViewModel.LibraryTreeNodeViewModels)
            {
                if (viewModel.IsVisible && viewModel.IsEnabled && viewModel.IsCheckable)
                {
                    if (viewModel.IsChecked.HasValue)
                    {
                        if (viewModel.IsChecked.Value)
                        {
                            hasFalse = false;

                            if (hasTrue == false)
                                break;
                        }
                        else
                        {
                            hasTrue = false;

                            if (hasFalse == false)
                                break;
                        }
                    }
                    else
                    {
                        hasUndeterminedState = true;
                        break;
                    }
                }
            }

            if (hasUndeterminedState)
                cnViewModel.IsChecked = null;
            else if (hasTrue)
                cnViewModel.IsChecked = true;
            else if (hasFalse)
                cnViewModel.IsChecked = false;
            else
                cnViewModel.IsChecked = null;
        }

        /// <summary>
        /// A new node starts unchecked and hidden; only category 0 starts expanded. The checkbox
        /// visibility is taken from the nullable checkable value, while IsCheckable stores null as
        /// false.
        /// </summary>
        private LibraryCategoryNodeViewModel CreateViewModel(Parameter para)
        {
            var displayController = this.GetService<ILibraryTreeNodeDisplayController>();

            var category = para.Category;
            var parentId = category.ParentId;
            var categoryId = category.Id;
            var title = category.Title;

            bool isChecked = false;
            var isEnabled = displayController.IsEnabled(category);
            var isVisible = false;
            var isExpanded = (0 == category.Id ? true : false);

            var isCheckable = displayController.IsCheckable(category);
            var checkBoxVisibility = TextUtil.GetCheckboxVisibility(isCheckable);

            var viewModel = new LibraryCategoryNodeViewModel()
            {
                CheckboxVisibility = checkBoxVisibility,
                IsChecked = isChecked,
                IsCheckable = isCheckable ?? false,
                IsEnabled = isEnabled,
                IsExpanded = isExpanded,
                IsVisible = isVisible,
                LibraryTreeNodeBaseData = category,
                Title = title,
            };

            // Computed after the initializer, once the other properties are already set on the
            // view model.
            viewModel.SortingTag = viewModel.GetSortingTag();

            return viewModel;
        }

        /// <summary>
        /// Returns null when no node is registered for the category Id.
        /// </summary>
        private LibraryCategoryNodeViewModel GetViewModel(Parameter para)
        {
            var category = para.Category;
            var categoryId = category.Id;

            if (_categoryNodeViewModels.ContainsKey(categoryId))
            {
                return _categoryNodeViewModels[categoryId];
            }

            return null;
        }

        /// <summary>
        /// Dictionary.Add throws if the Id is already present; CreateViewModel calls this only
        /// after GetViewModel has returned null.
        /// </summary>
        private void Register(Parameter para, LibraryCategoryNodeViewModel cnViewModel)
        {
            var category = para.Category;
            var categoryId = category.Id;
            _categoryNodeViewModels.Add(categoryId, cnViewModel);

            cnViewModel.PropertyChanged += CategoryNodeViewModel_PropertyChanged;

            cnViewModel.LibraryTreeNodeViewModels.CollectionChanged += LibraryTreeNodeViewModels_CollectionChanged;

            // The HashSet uses LibraryCategory equality, so a category that is already present is
            // not subscribed twice.
            if (false == _registeredCategories.Contains(category))
            {
                _registeredCategories.Add(category);

                category.LibraryCategories.CollectionChanged += LibraryCategories_CollectionChanged;
                category.LibraryVideos.CollectionChanged += LibraryVideos_CollectionChanged;
            }
        }

        /// <summary>
        /// Throws KeyNotFoundException if no node is registered for the Id. Handlers are detached
        /// before the entry is removed, so the removed node raises no further callbacks here.
        /// </summary>
        private void Unregister(Parameter para)
        {
            var category = para.Category;
            var categoryId = category.Id;
            var cnViewModel = _categoryNodeViewModels[categoryId];

            if (_registeredCategories.Contains(category))
            {
                category.LibraryCategories.CollectionChanged -= LibraryCategories_CollectionChanged;
                category.LibraryVideos.CollectionChanged -= LibraryVideos_CollectionChanged;
                _registeredCategories.Remove(category);
            }

            cnViewModel.LibraryTreeNodeViewModels.CollectionChanged -= LibraryTreeNodeViewModels_CollectionChanged;
            cnViewModel.PropertyChanged -= CategoryNodeViewModel_PropertyChanged;

            _categoryNodeViewModels.Remove(categoryId);
        }

        /// <summary>
        /// Every added category is assumed to share the first item's ParentId. If the parent has no
        /// registered node, nothing is created. Each child is built through the controller resolved
        /// from the service container. Adding it to the parent's collection then raises
        /// LibraryTreeNodeViewModels_CollectionChanged for the parent.
        /// </summary>
        private void AddLibraryCategories(IList items)
        {
            var categories = items.Cast<LibraryCategory>().ToList();
            var parentId = categories.FirstOrDefault().ParentId;
            var cnvController = this.GetService<LibraryCategoryNodeViewModelController>() as IViewModelController;

            if (false == _categoryNodeViewModels.ContainsKey(parentId))
            {
                return;
            }

            var pCnViewModel = _categoryNodeViewModels[parentId];

            foreach (var category in categories)
            {
                var cnViewModel = (LibraryCategoryNodeViewModel)cnvController.CreateViewModel(
                    new Parameter()
                    {
                        Category = category,
                    });

                pCnViewModel.LibraryTreeNodeViewModels.Add(cnViewModel);
            }
        }

        /// <summary>
        /// The parent is taken from the first video. Unlike AddLibraryCategories there is no
        /// existence check, so the parent category node must already be registered or the indexer
        /// throws.
        /// </summary>
        private void AddLibraryVideos(IList items)
        {
            var videos = items.Cast<LibraryVideo>().ToList();
            var parentId = videos.FirstOrDefault().ParentId;
            var vnvController = this.GetService<LibraryVideoNodeViewModelController>() as IViewModelController;

            var pCnViewModel = _categoryNodeViewModels[parentId];

            foreach (var video in videos)
            {
                var vnViewModel = (LibraryVideoNodeViewModel)vnvController.CreateViewModel(
                    new LibraryVideoNodeViewModelController.Parameter()
                    {
                        Video = video,
                    });

                pCnViewModel.LibraryTreeNodeViewModels.Add(vnViewModel);
            }
        }

        /// <summary>
        /// Only additions are mirrored into the tree; the other actions leave existing nodes
        /// unchanged.
        /// </summary>
        private void LibraryCategories_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    if (e.NewItems.Count > 0)
                        AddLibraryCategories(e.NewItems);
                    break;

                case NotifyCollectionChangedAction.Replace:
                    break;

                case NotifyCollectionChangedAction.Remove:
                    break;

                case NotifyCollectionChangedAction.Move:
                    break;

                case NotifyCollectionChangedAction.Reset:
                    break;
            }
        }

        /// <summary>
        /// Mirrors only added videos into the parent category node; the other actions do nothing.
        /// </summary>
        private void LibraryVideos_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    if (e.NewItems.Count > 0)
                        AddLibraryVideos(e.NewItems);
                    break;

                case NotifyCollectionChangedAction.Replace:
                    break;

                case NotifyCollectionChangedAction.Remove:
                    break;

                case NotifyCollectionChangedAction.Move:
                    break;

                case NotifyCollectionChangedAction.Reset:
                    break;

            }
        }

        /// <summary>
        /// Returns null for a root node (negative ParentId) or when the parent category has no
        /// registered node. The parent model is fetched by Id from the category model controller
        /// and then mapped to its node by Id.
        /// </summary>
        private LibraryCategoryNodeViewModel GetParentCategoryNodeViewModel(LibraryCategoryNodeViewModel cnViewModel)
        {
            var parentId = ((LibraryCategory)cnViewModel.LibraryTreeNodeBaseData).ParentId;

            if (parentId < 0)
                return null;

            var mController = this.GetService<LibraryCategoryController>() as IModelController;
            var pCategory = (LibraryCategory)mController.GetModel(
                new LibraryCategoryController.Parameter()
                {
                    Id = parentId
                });

            return GetViewModel(new Parameter()
            {
                Category = pCategory,
            });
        }

        /// <summary>
        /// A visible child makes its parent visible. A hidden child hides the parent only when none
        /// of the parent's children is still visible. For example, with children A and B both
        /// visible, hiding B leaves the parent visible because A is visible. A change to the
        /// parent's IsVisible goes through its own PropertyChanged, so the rule carries on up the
        /// tree.
        /// </summary>
        private void CategoryNodeViewModelHandler_IsVisibleChanged(LibraryCategoryNodeViewModel cnViewModel)
        {
            var pCnViewModel = GetParentCategoryNodeViewModel(cnViewModel);
            if (null == pCnViewModel)
                return;

            if (cnViewModel.IsVisible == pCnViewModel.IsVisible)
                return;

            if (cnViewModel.IsVisible)
            {
                pCnViewModel.IsVisible = cnViewModel.IsVisible;
            }
            else if (false == cnViewModel.IsVisible)
            {
                bool empty = true;

                foreach (var viewModel in pCnViewModel.LibraryTreeNodeViewModels)
                {
                    if (viewModel.IsVisible)
                    {
                        empty = false;
                        break;
                    }
                }

                if (empty)
                    pCnViewModel.IsVisible = false;
            }
        }

        /// <summary>
        /// Copies this node's IsChecked to each checkable child category; that assignment raises
        /// the child's own handler, which carries the state further down. For video children,
        /// visibility, enablement and checkability are read again from the display controller. The
        /// state is copied only when the video is visible, enabled, has the select option enabled
        /// and is checkable. The node's own checked state is then recomputed upwards.
        /// </summary>
        private void CategoryNodeViewModelHandler_IsCheckedChanged(LibraryCategoryNodeViewModel cnViewModel)
        {
            var displayController = this.GetService<ILibraryTreeNodeDisplayController>();

            foreach (var viewModel in cnViewModel.LibraryTreeNodeViewModels)
            {
                if ((viewModel is LibraryCategoryNodeViewModel))
                {
                    var cnvm = (LibraryCategoryNodeViewModel)viewModel;
                    var category = (LibraryCategory)cnvm.LibraryTreeNodeBaseData;
                    var isCheckable = displayController.IsCheckable(category);
                    if (isCheckable ?? false)
                        cnvm.IsChecked = cnViewModel.IsChecked;
                }
                else if (viewModel is LibraryVideoNodeViewModel)
                {
                    var vnvm = (viewModel as LibraryVideoNodeViewModel);
                    var video = (LibraryVideo)vnvm.LibraryTreeNodeBaseData;

                    var isVisible = displayController.IsVisible(video);
                    vnvm.IsVisible = isVisible;
                    if (isVisible)
                    {
                        var isEnabled = displayController.IsEnabled(video);
                        vnvm.IsEnabled = isEnabled;
                        if (isEnabled)
                        {
                            if (viewModel.IsSelectOptionEnabled)
                            {
                                var isCheckable = displayController.IsCheckable(video);
                                vnvm.IsCheckable = isCheckable ?? false;
                                if (isCheckable ?? false)
                                    vnvm.IsChecked = cnViewModel.IsChecked;
                            }
                        }
                    }
                }
            }

            var categoryId = ((LibraryCategory)(cnViewModel.LibraryTreeNodeBaseData)).Id;

            RefreshCategoryNodeIsCheckedState(categoryId);
        }

        /// <summary>
        /// Refreshes the checkbox visibility from the display controller's nullable result. A
        /// checkable node makes its parent checkable. An uncheckable node makes its parent
        /// uncheckable only if no child of the parent is still checkable.
        /// </summary>
        private void CategoryNodeViewModelHandler_IsCheckableChanged(LibraryCategoryNodeViewModel cnViewModel)
        {
            var displayController = this.GetService<ILibraryTreeNodeDisplayController>();

            var category = (LibraryCategory)cnViewModel.LibraryTreeNodeBaseData;
            var isCheckable = displayController.IsCheckable(category);
            cnViewModel.CheckboxVisibility = TextUtil.GetCheckboxVisibility(isCheckable);

            var pCnViewModel = GetParentCategoryNodeViewModel(cnViewModel);
            if (null == pCnViewModel)
                return;

            if (cnViewModel.IsCheckable)
            {
                pCnViewModel.IsCheckable = cnViewModel.IsCheckable;
            }
            else
            {
                bool allUnCheckableItems = true;

                foreach (var ltnViewModel in pCnViewModel.LibraryTreeNodeViewModels)
                {
                    if (ltnViewModel.IsCheckable)
                    {
                        allUnCheckableItems = false;
                        break;
                    }
                }

                if (allUnCheckableItems)
                    pCnViewModel.IsCheckable = cnViewModel.IsCheckable;
            }
        }

        /// <summary>
        /// Category children are ignored here. For each added video node whose video is checkable,
        /// the parent category node of the video is found and made checkable, with its checkbox
        /// shown. The parent category is found through the model controller using the video's
        /// ParentId.
        /// </summary>
        private void AddLibraryTreeNodeViewModels(IList items)
        {
            var viewModels = items.Cast<LibraryTreeNodeViewModel>().ToList();

            foreach (var viewModel in viewModels)
            {
                if (viewModel is LibraryVideoNodeViewModel)
                {
                    var displayController = this.GetService<ILibraryTreeNodeDisplayController>();
                    var mController = this.GetService<LibraryCategoryController>() as IModelController;

                    var video = (LibraryVideo)viewModel.LibraryTreeNodeBaseData;
                    var isCheckable = displayController.IsCheckable(video);
                    if (isCheckable ?? false)
                    {
                        var categoryId = video.ParentId;
                        var category = (LibraryCategory)mController.GetModel(
                            new LibraryCategoryController.Parameter()
                            {
                                Id = categoryId
                            });

                        var cnViewModel = this.GetViewModel(new LibraryCategoryNodeViewModelController.Parameter()
                        {
                            Category = category,
                        });

                        cnViewModel.CheckboxVisibility = TextUtil.GetCheckboxVisibility(isCheckable);
                        cnViewModel.IsCheckable = isCheckable ?? false;
                    }
                }
            }
        }

        /// <summary>
        /// Dispatches on property-name strings, so renaming these properties on the view model
        /// means changing these literals as well. IsChecked is passed through UpdateIsChecked with
        /// the downward handler; any other property is ignored.
        /// </summary>
        private void CategoryNodeViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var cnViewModel = (LibraryCategoryNodeViewModel)sender;

            switch (e.PropertyName)
            {
                case "IsChecked":
                    {
                        cnViewModel.UpdateIsChecked(CategoryNodeViewModelHandler_IsCheckedChanged);
                        break;
                    }

                case "IsVisible":
                    {
                        CategoryNodeViewModelHandler_IsVisibleChanged(cnViewModel);
                        break;
                    }

                case "IsCheckable":
                    {
                        CategoryNodeViewModelHandler_IsCheckableChanged(cnViewModel);
                        break;
                    }
            }
        }

        /// <summary>
        /// Only additions to a node's children are handled; they can make the parent node
        /// checkable.
        /// </summary>
        private void LibraryTreeNodeViewModels_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    AddLibraryTreeNodeViewModels(e.NewItems);
                    break;

                case NotifyCollectionChangedAction.Replace:
                    break;

                case NotifyCollectionChangedAction.Remove:
                    break;

                case NotifyCollectionChangedAction.Move:
                    break;

                case NotifyCollectionChangedAction.Reset:
                    break;
            }
        }
    }
}

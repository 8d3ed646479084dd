/*
 * Guards check-state updates against re-entry: each node is put in a shared static list while its
 * update delegate runs, and a nested call for that same node returns without running the delegate.
 */
using System;
using System.Collections.Generic;
using ElvaRia.LocalCache.Manager.ViewModels;

namespace ElvaRia.LocalCache.Manager.ViewModelControllers
{
    static class LibraryTreeNodeViewModelExtension
    {
        /// <summary>
        /// Static and used with no locking, so one list serves both overloads; a node is in it only
        /// while its own update runs.
        /// </summary>
        static List<LibraryTreeNodeViewModel> _isCheckedUpdatingList;
        public static List<LibraryTreeNodeViewModel> IsCheckedUpdatingList { get { return _isCheckedUpdatingList; } }
        static LibraryTreeNodeViewModelExtension()
        {
            _isCheckedUpdatingList = new List<LibraryTreeNodeViewModel>();
        }
        public static void UpdateIsChecked(this LibraryCategoryNodeViewModel cnViewModel, Action<LibraryCategoryNodeViewModel> updateMethod)
        {
            if (_isCheckedUpdatingList.Contains(cnViewModel))
            {
                return;
            }
            try
            {
                _isCheckedUpdatingList.Add(cnViewModel);
                updateMethod(cnViewModel);
            }
            finally
            {
                // Runs even if the delegate throws, so a failed update never leaves the node
                // blocked for later calls.
                _isCheckedUpdatingList.Remove(cnViewModel);
            }
        }
        public static void UpdateIsChecked(this LibraryVideoNodeViewModel vnViewModel, Action<LibraryVideoNodeViewModel> updateMethod)
        {
            if (_isCheckedUpdatingList.Contains(vnViewModel))
            {
                return;
            }
            try
            {
                _isCheckedUpdatingList.Add(vnViewModel);
                updateMethod(vnViewModel);
            }
            finally
            {
                _isCheckedUpdatingList.Remove(vnViewModel);
            }
        }
    }
}

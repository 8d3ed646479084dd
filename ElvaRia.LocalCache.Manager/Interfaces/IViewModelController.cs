/*
 * Creates, retrieves and removes view models, each call selecting its view model through an
 * untyped object parameter.
 */
using ElvaRia.LocalCache.Manager.ViewModels;

namespace ElvaRia.LocalCache.Manager.Interfaces
{
    public interface IViewModelController
    {
        ViewModelBase CreateViewModel(object parameter);
        ViewModelBase GetViewModel(object parameter);
        void RemoveViewModel(object parameter);
    }
}

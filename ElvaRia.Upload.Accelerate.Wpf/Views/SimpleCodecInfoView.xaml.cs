/*
 * Sets the view's DataContext to the view model from the CodecInfoViewModelController registered
 * with UiServiceProvider.BasicService. This happens right after InitializeComponent, so bindings
 * declared in markup resolve against that view model. When BasicService is null, the DataContext
 * is left unset.
 */
using ElvaRia.Upload.Accelerate.Wpf.Commands;
using ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers;
using ElvaRia.Upload.Accelerate.Wpf.ViewModels;
using ElvaRia.Upload.Components;
using System.Windows;
using System.Windows.Controls;

namespace ElvaRia.Upload.Accelerate.Wpf.Views
{
    public partial class SimpleCodecInfoView
    {
        #region Constructor

        public SimpleCodecInfoView()
        {
            InitializeComponent();

            this.BindingDataContext();
        }

        #endregion

        #region Bindings

        private void BindingDataContext()
        {
            if (UiServiceProvider.BasicService != null)
            {
                CodecInfoViewModelController controller = UiServiceProvider.BasicService.GetService<CodecInfoViewModelController>();
                this.DataContext = controller.GetViewModel();
            }
        }
        #endregion
    }
}

/*
 * Code-behind for a video node view that turns mouse-up events on its retry label, download image
 * and cancel image into calls on the LibraryVideoNodeViewModel held in DataContext.
 */
using System.Windows.Input;
using ElvaRia.Library.Api.Client;
using ElvaRia.LocalCache.Manager.ViewModels;
namespace ElvaRia.LocalCache.Manager.Views
{
    /// <summary>
    /// Interaction logic for LibraryVideoNodeView.xaml
    /// </summary>
    public partial class LibraryVideoNodeView
    {
        public LibraryVideoNodeView()
        {
            InitializeComponent();          
        }
        
        private void lblRetry_MouseUp(object sender, MouseButtonEventArgs e)
        {
            // This direct cast throws if DataContext is another type, and a null DataContext fails
            // on the call. Retry passes true, while the download image passes false.
            var vm = (LibraryVideoNodeViewModel)this.DataContext;
            vm.StartDownload(true);
        }

        private void imgDownloadVideo_MouseUp(object sender, MouseButtonEventArgs e)
        {
            var vm = (LibraryVideoNodeViewModel)this.DataContext;
            vm.StartDownload(false);      
        }

        private void imgCancelDownload_MouseUp(object sender, MouseButtonEventArgs e)
        {
            var vm = (LibraryVideoNodeViewModel)this.DataContext;
            vm.CancelDownload();
        }

    }
}

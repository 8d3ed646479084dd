/*
 * Builds the main window's view model and starts the library load. A root category model is
 * created first and shared, going both into the main view model's parameters and into the data
 * manager's load parameter. The DataContext is set before loading, then the control panel is
 * refreshed and the nightly checkbox is set from the download manager's current schedule. Toggling
 * the box later writes the schedule back.
 */
using ElvaRia.LocalCache.Manager.Controllers;
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.ModelControllers;
using ElvaRia.LocalCache.Manager.ViewModelControllers;
using ElvaRia.LocalCache.Manager.Commands;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Scheduler;

namespace ElvaRia.LocalCache.Manager.Views
{
    /// <summary>
    /// Interaction logic for MainView.xaml
    /// </summary>
    public partial class MainView
    {
        public MainView()
        {
            InitializeComponent();
            // Must run after InitializeComponent, because it reads chkNightlySchedule, which
            // exists only once the XAML is loaded.
            InitializeDataContext();
        }

        private void InitializeDataContext()
        {
            var services = BasicServiceProvider.Services;
            var modelController = services.GetService<LibraryCategoryController>();
            var model = (LibraryCategory)modelController.CreateModel(new LibraryCategoryController.Parameter { Id = 0, ParentId = -1 }); //Root folder node. Use dummy id.          
            
            // Kept in a local so the ProcessAborted handler below can write its Message after the
            // view model already holds it.
            var errorMessage = new ErrorMessage();
            var mainViewViewModelController = (IViewModelController)services.GetService<MainViewViewModelController>();
            var viewModel = mainViewViewModelController.CreateViewModel(new MainViewViewModelController.Parameter
                {
                    CancelAllDownloadCommand = services.GetService<CancelDownloadCommand>(),
                    ErrorMsg = errorMessage,
                    Category = model,
                    NotificationMsg = new NotificationMessage(),
                    DownloadSelectedVideosCommand = services.GetService<DownloadCommand>()
                });

            DataContext = viewModel;

            //! Load data from database.
            var param = new LibraryDataManagerParameter { RootLibraryCategoryModel = model };
            var libraryDataManager = services.GetService<ILibraryDataManager>();
            // Subscribed before LoadLibraryData so a failure raised during the load reaches this
            // handler.
            libraryDataManager.ProcessAborted += (sender, e) =>
            {
                Logger.Log(e.Exception, "Unable to load the library.", "{5C0D8E2A-7B41-4E6F-9A3D-2F1B6C8E4A17}");
                // The user sees the exception's own message after a fixed prefix; the full
                // exception goes to the log call above.
                errorMessage.Message = string.Format("Unable to load the library: {0}", e.Exception.Message);
            };
            libraryDataManager.LoadLibraryData(param);

            //! Force refresh view model, since data are laoded after the data context is set.
            var libraryContentViewModelController = services.GetService<LibraryContentViewModelController>();
            libraryContentViewModelController.UpdateControlPanelView(true, -1);           

            chkNightlySchedule.IsChecked = services.GetService<VideoDownloadManager>().GetCurrentScheduleType() == ScheduleType.Nightly;
        }

        /// <summary>
        /// Downloads run at any time, or only inside the nightly window.
        /// </summary>
        private void chkNightlySchedule_Changed(object sender, System.Windows.RoutedEventArgs e)
        {
            var downloadManager = BasicServiceProvider.Services.GetService<VideoDownloadManager>();
            // IsChecked is a nullable bool, so both false and null select ScheduleType.None.
            var scheduleType = chkNightlySchedule.IsChecked == true ? ScheduleType.Nightly : ScheduleType.None;
            // UpdateSchedule is called only when the type differs, so setting the box to the
            // schedule already in effect, as the load step does, leaves the schedule alone.
            if (downloadManager.GetCurrentScheduleType() != scheduleType)
            {
                downloadManager.UpdateSchedule(scheduleType);
            }
        }


    }
}

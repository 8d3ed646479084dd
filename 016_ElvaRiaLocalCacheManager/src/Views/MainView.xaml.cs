using ElvaRia.LocalCache.Manager.Controllers;
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.ModelControllers;
using ElvaRia.LocalCache.Manager.ViewModelControllers;
using ElvaRia.LocalCache.Manager.Commands;
using ElvaRia.Upload.Components;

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
            InitializeDataContext();
        }

        /// <summary>
        /// The order matters. The root model is built first, then the view model is built around it
        /// and set as DataContext, then data is loaded into that same root model, and last the
        /// control panel is refreshed.
        /// </summary>
        private void InitializeDataContext()
        {
            var services = BasicServiceProvider.Services;
            var modelController = (LibraryCategoryController)services.GetService<LibraryCategoryController>();
            var model = (LibraryCategory)modelController.CreateModel(new LibraryCategoryController.Parameter { Id = 0, ParentId = -1 }); //Root folder node. Use dummy id.          
            
            var mainViewViewModelController = (MainViewViewModelController)services.GetService<MainViewViewModelController>();
            var viewModel = mainViewViewModelController.CreateViewModel(new MainViewViewModelController.Parameter
                {
                    CancelAllDownloadCommand = services.GetService<CancelDownloadCommand>(),
                    ErrorMsg = new ErrorMessage(),
                    Category = model,
                    NotificationMsg = new NotificationMessage(),
                    DownloadSelectedVideosCommand = services.GetService<DownloadCommand>()
                });

            DataContext = viewModel;

            //! Load data from database.
            var param = new LibraryDataManagerParameter { RootLibraryCategoryModel = model };
            // The loader receives the same root model that was passed as Category, so loaded data
            // lands under the tree's root.
            var libraryDataManager = (ILibraryDataManager)services.GetService<ILibraryDataManager>();
            libraryDataManager.LoadLibraryData(param);

            //! Force refresh view model, since data are laoded after the data context is set.
            var libraryContentViewModelController = (LibraryContentViewModelController)services.GetService<LibraryContentViewModelController>();
            libraryContentViewModelController.UpdateControlPanelView(true, -1);           
        }


    }
}

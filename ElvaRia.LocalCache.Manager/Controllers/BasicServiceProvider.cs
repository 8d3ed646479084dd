using System;
using System.ComponentModel.Design;
using MahApps.Metro.Controls;
using ElvaRia.LocalCache.Manager.ModelControllers;
using ElvaRia.LocalCache.Manager.Commands;
using ElvaRia.LocalCache.Manager.DataAccess;
using ElvaRia.LocalCache.Manager.ViewModelControllers;
using ElvaRia.Upload.Components;
using ElvaRia.LocalCache.Manager.Interfaces;
using ElvaRia.Library.Api.Client;
using ElvaRia.LocalCache.Manager.Properties;

namespace ElvaRia.LocalCache.Manager.Controllers
{
    /// <summary>
    /// Facade for the boot-strapping logic
    /// </summary>
    public static class BasicServiceProvider
    {
        private static ServiceContainer _basicServices = null;
        private static MetroWindow _rootWindow;

        /// <summary>
        /// Gets the root window of this program. This is the parent instance of all the sub windows.
        /// </summary>
        public static MetroWindow RootWindow
        {
            get { return _rootWindow; }
            set
            {
                if (_rootWindow != value)
                {
                    _rootWindow = value;
                }
            }
        }

        /// <summary>
        /// Holds a collection of all the loaded services.
        /// </summary>
        public static IServiceProvider Services
        {
            get
            {
                return _basicServices;
            }
        }

        /// <summary>
        /// Initializes the services
        /// </summary>
        /// <param name="parentProvider">The service provider of the process who called this manager.</param>
        public static void InitializeServices(IServiceProvider parentProvider)
        {
            // A second call is ignored, so the parent provider passed the first time stays in
            // effect for the life of the process.
            if (_basicServices != null)
            {
                // Already initialized.
                return;
            }

            // Lookups that miss in this container fall through to the parent provider.
            ServiceContainer services = new ServiceContainer(parentProvider);

            // Order matters: every later group is built with this same container, and the command,
            // model and view model controllers may look up the data reader, library manager, API
            // client and download manager while being constructed.
            InitializeControllers(services);
            InitializeCommands(services);
            InitializeModelControllers(services);
            InitializeViewModelControllers(services);

            // Assigned only after every group has been registered, so Services stays null until
            // initialization has fully succeeded; if a constructor throws, a later call starts
            // over with a fresh container.
            _basicServices = services;
        }

        /// <summary>
        /// Stop all services
        /// </summary>
        public static void StopAllServices()
        {
            // Does nothing when services were never initialized, so it can be called on any
            // shutdown path.
            if (_basicServices != null)
            {
                // Only the download manager is disposed here; the other services are left to the
                // process.
                VideoDownloadManager downloadManager = _basicServices.GetService<VideoDownloadManager>();
                downloadManager.Dispose();
            }
        }

        /// <summary>
        /// Loads the different controllers into the basic service provider.
        /// </summary>
        /// <param name="services">The container where all the services are held</param>
        private static void InitializeControllers(ServiceContainer services)
        {
            // Paths are read once from the package utility and then shared by the reader and the
            // download manager.
            string binPath = null;
            string dbPath = null;
            string libServerLocalCachePath = null;
            using (var cvnetex = new FenviNor.CvNetEx())
            {
                binPath = cvnetex.GetLibraryServerDataPath();
                dbPath = cvnetex.GetLibraryServerDatabasePath();
                libServerLocalCachePath = cvnetex.GetLibraryServerLocalCachePath();
                // When no separate local cache folder is configured, the cache falls back to the
                // server data folder.
                if (string.IsNullOrEmpty(libServerLocalCachePath)) libServerLocalCachePath = binPath;
            }

            var cvdbreader = new CvdbDataReader(services)
            {
                BinaryDirPath = binPath,
                DatabaseFilePath = dbPath,
                LocalCacheDirPath = libServerLocalCachePath,
            };
            // Library data is loaded before registration, so the reader is never exposed to other
            // services while still empty.
            cvdbreader.LoadLibraryData();
            // Registered under its interface; consumers must ask for ICvdbDataReader, not the
            // concrete type.
            services.AddService(typeof(ICvdbDataReader), cvdbreader);

            var libraryManager = new LibraryDataManager(services);
            services.AddService(typeof(ILibraryDataManager), libraryManager);

            var apiClient = WebplayerApiServiceClientFactory.CreateServiceClient(services);
            services.AddService(typeof(IWebplayerApiClient), apiClient);

            var videoDownloader = new VideoDownloadManager(services)
            {
                BinaryDataDirPath = binPath,
                LocalCacheDataDirPath = libServerLocalCachePath,
                MaximumConcurrentJobs = Settings.Default.MaximumDownloader,
            };
            // Registered under the concrete type, which is what StopAllServices looks up.
            services.AddService(typeof(VideoDownloadManager), videoDownloader);
        }

        /// <summary>
        /// Loads the different controllers for the commands into the basic service provider.
        /// </summary>
        /// <param name="services">The container where all the services are held</param>
        private static void InitializeCommands(ServiceContainer services)
        {
            var downloadCommand = new DownloadCommand(services);
            services.AddService(typeof(DownloadCommand), downloadCommand);

            var cancelDownloadCommand = new CancelDownloadCommand(services);
            services.AddService(typeof(CancelDownloadCommand), cancelDownloadCommand);
        }

        /// <summary>
        /// Loads the different controllers for the data model classes into the basic service provider.
        /// </summary>
        /// <param name="services">The container where all the services are held</param>
        private static void InitializeModelControllers(ServiceContainer services)
        {
            var libCategoryController = new LibraryCategoryController(services);
            services.AddService(typeof(LibraryCategoryController), libCategoryController);

            var libVideoController = new LibraryVideoController(services);
            services.AddService(typeof(LibraryVideoController), libVideoController);

            var libChapterController = new LibraryChapterController(services);
            services.AddService(typeof(LibraryChapterController), libChapterController);
        }

        /// <summary>
        /// Loads the different controllers for the different view models into the basic service provider.
        /// </summary>
        /// <param name="services">The container where all the services are held</param>
        private static void InitializeViewModelControllers(ServiceContainer services)
        {
            var messageDisplayer = new MessageViewModelDisplayer(services);
            services.AddService(typeof(MessageViewModelDisplayer), messageDisplayer);

            var mainViewController = new MainViewViewModelController(services);
            services.AddService(typeof(MainViewViewModelController), mainViewController);

            var contentController = new LibraryContentViewModelController(services);
            services.AddService(typeof(LibraryContentViewModelController), contentController);

            var catNodeController = new LibraryCategoryNodeViewModelController(services);
            services.AddService(typeof(LibraryCategoryNodeViewModelController), catNodeController);

            var videoNodeController = new LibraryVideoNodeViewModelController(services);
            services.AddService(typeof(LibraryVideoNodeViewModelController), videoNodeController);

            var treeNodeDisplayController = new LibraryTreeNodeDisplayController(services);
            // The only view model controller registered under an interface rather than its
            // concrete type.
            services.AddService(typeof(ILibraryTreeNodeDisplayController), treeNodeDisplayController);
        }
    }
}

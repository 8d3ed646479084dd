/*
 * Builds one service container chained to a caller-supplied parent provider and registers a single
 * instance of each view and view-model controller in it. Each controller is constructed with this
 * same container as its own parent, so controllers can reach each other and the services the
 * parent supplies. Because each controller is added only after its constructor returns, a
 * constructor can resolve parent services and controllers registered earlier in the list, but not
 * later ones. InitializeServices must run before BasicService or DisposeUnmanagedResources are
 * used.
 */
using System;
using System.ComponentModel.Design;
using System.Windows;
using ElvaRia.Upload.Accelerate.Wpf.ViewControllers;
using ElvaRia.Upload.Components;

namespace ElvaRia.Upload.Accelerate.Wpf
{
	/// <summary>
	/// The default service provider for the ui layer
	/// </summary>
	internal static class UiServiceProvider
	{
		/// <summary>
		/// Stays null until InitializeServices runs, so BasicService and DisposeUnmanagedResources
		/// must be used only after that call.
		/// </summary>
		private static ServiceContainer services;

		/// <summary>
		/// Default basic service provider for the ui layer which is build when calling the  <see cref="InitializeServices"/>
		/// </summary>
		public static IServiceProvider BasicService
		{
			get
			{
				// Exposed only as IServiceProvider, so callers of this property resolve services
				// without the AddService members of the container.
				return services;
			}
		}
		
		/// <summary>
		/// Initialize the service of the default service provider
		/// </summary>
		/// <param name="parentProvider"></param>
		public static void InitializeServices(IServiceProvider parentProvider)
		{
			// A second call replaces the container and constructs a fresh set of controllers.
			services = new ServiceContainer(parentProvider);
			SetupViewControllers(services);
		}

		/// <summary>
		/// Dispose all unmanaged resources
		/// </summary>
		public static void DisposeUnmanagedResources()
		{
			// Each dispose runs in its own try block, so a failure on the uploader does not stop
			// the converter from being disposed; all failures are swallowed.
			try
			{
				// SetupViewControllers registers only controllers, so this lookup is answered
				// through the parent provider.
				var fileUploader = services.GetService<IFileUploader>();
				if (fileUploader is IDisposable)
				{
					((IDisposable)fileUploader).Dispose();
				}
			}
			catch
			{
			}
			try
			{
				var fileConverter = services.GetService<IFileConverter>();
				if (fileConverter is IDisposable)
				{
					((IDisposable)fileConverter).Dispose();
				}
			}
			catch
			{
			}
		}
		
		/// <summary>
		/// Every controller is registered under its own concrete type, which is the key other code
		/// must use to look it up.
		/// </summary>
		private static void SetupViewControllers(ServiceContainer services)
		{
			// command controller
			var commandsController = new ProcessCommandsController(services);
			services.AddService(typeof(ProcessCommandsController), commandsController);

			var librarySearchViewModelController = new ViewModelControllers.LibraryFileSearchViewModelController(services);
			services.AddService(typeof(ViewModelControllers.LibraryFileSearchViewModelController), librarySearchViewModelController);

			var libraryFileConvertUploadViewModelController = new ViewModelControllers.LibraryFileConvertUploadViewModelController(services);
			services.AddService(typeof(ViewModelControllers.LibraryFileConvertUploadViewModelController), libraryFileConvertUploadViewModelController);

			var libraryRecordProgressViewModelController = new ViewModelControllers.LibraryRecordProgressViewModelController(services);
			services.AddService(typeof(ViewModelControllers.LibraryRecordProgressViewModelController), libraryRecordProgressViewModelController);

			var timeInfoViewModelController = new ViewModelControllers.TimeInfoViewModelController(services);
			services.AddService(typeof(ViewModelControllers.TimeInfoViewModelController), timeInfoViewModelController);
			 
			// Construction order matters only for constructors that resolve other controllers;
			// moving a registration earlier or later changes what those constructors can see.
			var codecInfoViewModelController = new ViewModelControllers.CodecInfoViewModelController(services);
			services.AddService(typeof(ViewModelControllers.CodecInfoViewModelController), codecInfoViewModelController);
			
			var librarySyncCmdViewModelController = new ViewModelControllers.LibrarySyncCommandViewModelController(services);
			services.AddService(typeof(ViewModelControllers.LibrarySyncCommandViewModelController), librarySyncCmdViewModelController);
			
			var simpleSettingViewModelController = new ViewModelControllers.SimpleSettingViewModelController(services);
			services.AddService(typeof(ViewModelControllers.SimpleSettingViewModelController), simpleSettingViewModelController);
			
			var simpleSplashScreenViewModelController = new ViewModelControllers.SimpleSplashViewModelController(services);
			services.AddService(typeof(ViewModelControllers.SimpleSplashViewModelController), simpleSplashScreenViewModelController);
		}
	}
}

using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Linq;
using ElvaRia.Upload.Accelerate.DataContracts;
using ElvaRia.Upload.Accelerate.UiLogic;
using ElvaRia.Upload.Accelerate.Wpf.ViewModels;
using ElvaRia.Upload.Adapters;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Controller;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers
{
	/// <summary>
	/// The class which defines the controller for the LibraryFileSearch view model
	/// </summary>
	internal class LibraryFileSearchViewModelController : IDisposable, IServiceProvider
	{
		private bool disposed = false;
		private ServiceContainer services;
		private object accessLock;
		private LibraryFileSearchViewModel viewModel;
		
		#region -- Class members --
		/// <summary>
		/// The initialization constructor
		/// </summary>
		/// <param name="parentProvider">The parent service provider</param>
		public LibraryFileSearchViewModelController(IServiceProvider parentProvider)
		{
			this.services = new ServiceContainer(parentProvider);
			this.accessLock = new object();
			
			var searchProgress = this.GetService<FileSearchProgress>();
			// Both subscriptions are made at construction, so FileSearchProgress and
			// FileSyncProcessController must be resolvable from the parent by then.
			searchProgress.PropertyChanged += new PropertyChangedEventHandler(progressInfo_PropertyChanged);
			var fileSyncProcCtrl = this.GetService<FileSyncProcessController>();
			fileSyncProcCtrl.ProcessAborted += new EventHandler<ProcessAbortedEventArgs>(fileSyncProcCtrl_ProcessAborted);
		}
		
		/// <summary>
		/// Return the view model of the controller
		/// </summary>
		/// <returns>the view model instance</returns>
		public LibraryViewModel GetViewModel()
		{
			lock (this.accessLock)
			{
				if (this.viewModel == null)
				{
					this.viewModel = new LibraryFileSearchViewModel();
				}
			}
			return this.viewModel;
		}
		#endregion
		

		#region -- Search progress event handlers --

		private void progressInfo_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (this.viewModel != null)
			{
				// The property name is checked on the UI thread, and only the Activity text
				// reaches the view model.
				DispatchUtil.Dispatch(() => {
                    var searchProgress = (FileSearchProgress)sender;
					if (e.PropertyName == "Activity")
					{
                        viewModel.Message = searchProgress.Activity;
					}
				});
			}
		}
		#endregion -- end of search progress event handlers ---
		

		private void fileSyncProcCtrl_ProcessAborted(object sender, ProcessAbortedEventArgs e)
		{
			// Aborts that happen before the view model exists are not shown.
			if (this.viewModel != null)
			{
				var msg = (string)null;
				// Cancellation shows the exception text as is. EntryPointNotFoundException is
				// reported as a failure to reach the acceleration service, and anything else as a
				// sync failure. The text is built on the raising thread; only the assignment is
				// dispatched.
				if (e.Exception is OperationCanceledException)
				{
					msg = e.Exception.Message;
				}
				else if (e.Exception is EntryPointNotFoundException)
				{
					msg = string.Format("Unable to connect to acceleration service in library server {0}", e.Exception.Message);
				}
				else
				{
					msg = string.Format("Unable to sync file from server. {0}", e.Exception.Message);
				}
				DispatchUtil.Dispatch(() => 
				{
					this.viewModel.Message = msg;
				});
			}
		}
		
		#region -- IDisposable Implementation --

		/// <summary>
		/// Releases the unmanaged resources used by this UI element and optionally releases thhe managed resources
		/// </summary>
		/// <param name="disposing">A value indicates whether the method was explicitly invoked</param>
		protected virtual void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				try
				{
					this.services.Dispose();
				}
				catch
				{
				}
				this.disposed = true;
			}
		}

		/// <summary>
		/// Performs application-defined tasks associated with freeing, releasing, or
		/// resetting unmanaged resources.
		/// </summary>
		/// <filterpriority>2</filterpriority>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion

		object IServiceProvider.GetService(Type serviceType)
		{
			if (this.services != null)
			{
				return this.services.GetService(serviceType);
			}
			return null;
		}

		~LibraryFileSearchViewModelController()
		{
			this.Dispose(false);
		}
	}
}

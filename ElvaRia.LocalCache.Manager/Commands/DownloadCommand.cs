using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows;
using System.ComponentModel.Design;
using System.Windows.Input;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Forms;

namespace ElvaRia.LocalCache.Manager.Commands {
	using Models;
	using Interfaces;
	using Controllers;
	using ViewModels;
	using ViewModelControllers;

	//
	// Overview: An extended command for starting the download sessions
	//           of the local cache files of the selected videos.
	//
	internal class DownloadCommand : IDisposable, IServiceProvider, ICommand {
		private bool disposed;
		private ServiceContainer services;

		private bool _canExecute;
		private EventHandler canExecuteChangedHandler;

		#region IDisposable

		public void Dispose() {
			// "this.Dispose(true)" checks disposed state.
			this.Dispose(true);

			// Prevent the finalizer from running.
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing) {
			if(!this.disposed) {
				try { this.services.Dispose(); }
				catch { }

				// Set disposed state.
				this.disposed = true;
			}
		}

		#endregion

		#region IServiceProvider

		object IServiceProvider.GetService(Type serviceType) {
			if(this.services != null) {
				return this.services.GetService(serviceType);
			}

			return null;
		}

		#endregion

		#region ICommand

		bool ICommand.CanExecute(object parameter) {
			return this._canExecute;
		}

		event EventHandler ICommand.CanExecuteChanged {
			add { this.canExecuteChangedHandler += value; }
			remove { this.canExecuteChangedHandler -= value; }
		}

		void ICommand.Execute(object parameter) {
			// The parameter must be the LibraryCategory whose tree holds the selection; any other
			// type throws InvalidCastException here.
			var libraryCategory = (LibraryCategory)parameter;
			// Materialised once so the count check and the loop below work on the same selection.
			var selectedVideos = libraryCategory.GetSelectedVideos().ToList();

			// An empty selection returns before any control panel change, so the start command
			// stays visible.
			if(selectedVideos.Count <= 0) {
				MessageBox.Show(
					"Please choose videos to download their local cache.",
					"ElvaRia Local Cache Manager",
					MessageBoxButton.OK,
					MessageBoxImage.Asterisk
				);

				return;
			}

			DownloadSelectedVideos(selectedVideos);
		}

		#endregion

		// Constructors.
		public DownloadCommand(IServiceProvider parentProvider) {
			this.services = new ServiceContainer(parentProvider);

			this._canExecute = true;
		}
		~DownloadCommand() {
			// Do not change this code.
			//   Put cleanup code in Dispose(bool disposing) above.
			this.Dispose(false);
		}


		private void OnCanExecuteChanged(EventArgs e) {
			if(this.canExecuteChangedHandler != null) {
				this.canExecuteChangedHandler(this, e);
			}
		}

		private void RaiseCanExecuteChangedEvent() {
			UiInvokeExtension.DispatchWpf(() => OnCanExecuteChanged(EventArgs.Empty));
		}

		/// <summary>
		/// Videos without a node view model are skipped without notice, and the rest still start.
		/// </summary>
		private void DownloadSelectedVideos(List<LibraryVideo> videos) {
			IViewModelController libraryVideoNodeViewModelController = ((IServiceProvider)this).GetService<LibraryVideoNodeViewModelController>();
			foreach(var video in videos) {
				var libraryVideoNodeViewModel = (LibraryVideoNodeViewModel)libraryVideoNodeViewModelController.GetViewModel(new LibraryVideoNodeViewModelController.Parameter {
					Video = video
				});
				if(libraryVideoNodeViewModel != null) {
					if(string.IsNullOrEmpty(libraryVideoNodeViewModel.ErrorMessage)) {
						// No error message observed from both Chapters and ChapterFiles.
						// Local cache files of this video should be ready to grant access now.
						// Start downloading.
						libraryVideoNodeViewModel.StartDownload(false);
					}
					else {
						// Either Chapters or ChapterFiles has error message.
						// Local cache files of this video should not be ready to grant access now.
						// Start to download with preparation.
						libraryVideoNodeViewModel.StartDownload(true);
					}
				}
			}

			// Sets the control panel to make it look busy.
			IViewModelController libraryContentViewModelController = ((IServiceProvider)this).GetService<LibraryContentViewModelController>();
			var libraryContentViewModel = (LibraryContentViewModel)libraryContentViewModelController.GetViewModel(
				null
			);
			if(libraryContentViewModel != null) {
				libraryContentViewModel.ControlPanelViewModel.StartCommandViewModelVisibility = Visibility.Collapsed;
				libraryContentViewModel.ControlPanelViewModel.SummaryMessageAndStopCommandVisibility = Visibility.Visible;
				libraryContentViewModel.ControlPanelViewModel.StopCommandViewModelVisibility = Visibility.Visible;
				libraryContentViewModel.ControlPanelViewModel.ContentSummaryMessage = string.Empty;
			}
		}
	}
}

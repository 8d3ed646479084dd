using System;
using System.Windows;
using System.ComponentModel.Design;
using System.Windows.Input;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Forms;

namespace ElvaRia.LocalCache.Manager.Commands {
	using Controllers;

	//
	// Overview: An extended command for cancelling the cached files 
	//           download sessions of the selected videos.
	//
	internal class CancelDownloadCommand : IDisposable, IServiceProvider, ICommand {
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

		/// <summary>
		/// _canExecute is set only in the constructor, so the command always reports itself
		/// enabled, and nothing in this class raises CanExecuteChanged.
		/// </summary>
		bool ICommand.CanExecute(object parameter) {
			return this._canExecute;
		}

		event EventHandler ICommand.CanExecuteChanged {
			add { this.canExecuteChangedHandler += value; }
			remove { this.canExecuteChangedHandler -= value; }
		}

		/// <summary>
		/// The parameter is ignored: every running job is cancelled, not only the jobs of the
		/// selected videos.
		/// </summary>
		void ICommand.Execute(object parameter) {
			// Cancels all download sessions.
			var videoDownloadManager = ((IServiceProvider)this).GetService<VideoDownloadManager>();
			videoDownloadManager.CancelAllJobs();
		}

		#endregion

		// Constructors.
		public CancelDownloadCommand(IServiceProvider parentProvider) {
			// This container registers nothing itself, so VideoDownloadManager is resolved through
			// the parent provider.
			this.services = new ServiceContainer(parentProvider);

			this._canExecute = true;
		}
		~CancelDownloadCommand() {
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
	}
}

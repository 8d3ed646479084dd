/*
 * Turns conversion and upload progress notifications from shared progress objects into a status
 * message and a 0–100 progress value on one view model. The constructor subscribes to
 * FileConversionProgress and FileUploadProgress when the container can supply them. Each change is
 * marshalled onto the application dispatcher and mapped by property name: Percentage is scaled, a
 * state becomes a status text, and an exception adds its message. Both sources write the same
 * Message and Progress, so whichever event arrives last is shown. Notifications raised before
 * GetViewModel first creates the view model are dropped.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using ElvaRia.Upload.Accelerate.DataContracts;
using ElvaRia.Upload.Accelerate.UiLogic;
using ElvaRia.Upload.Accelerate.Wpf.ViewModels;
using ElvaRia.Upload.Adapters;
using ElvaRia.Upload.Components;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers
{
	/// <summary>
	/// The class which defines the controller for the LibraryFileConvertUpload view model
	/// </summary>
	internal class LibraryFileConvertUploadViewModelController : IDisposable, IServiceProvider
	{
		private bool disposed = false;
		private ServiceContainer services;
		/// <summary>
		/// Guards only the lazy creation in GetViewModel.
		/// </summary>
		private object accessLock;
		/// <summary>
		/// Null until GetViewModel is first called; the event handlers test it before dispatching.
		/// </summary>
		private LibraryFileConvertUploadViewModel viewModel;

		/// <summary>
		/// The initialization constructor
		/// </summary>
		/// <param name="parentProvider">The parent service provider</param>
		public LibraryFileConvertUploadViewModelController(IServiceProvider parentProvider)
		{
			// The child container falls back to the parent for lookups, which is where the
			// progress objects come from.
			this.services = new ServiceContainer(parentProvider);
			this.accessLock = new object();
			var convertProgress = this.GetService<FileConversionProgress>();
			// A missing progress service simply leaves that source unsubscribed instead of failing
			// construction.
			if (convertProgress != null)
			{
				convertProgress.PropertyChanged += new PropertyChangedEventHandler(convertProgress_PropertyChanged);
			}
			var uploadProgress = this.GetService<FileUploadProgress>();
			if (uploadProgress != null)
			{
				uploadProgress.PropertyChanged += new PropertyChangedEventHandler(uploadProgress_PropertyChanged);
			}
		}
		
		#region -- Class members --
		/// <summary>
		/// Return the view model of the controller
		/// </summary>
		/// <returns>the view model instance</returns>
		public LibraryViewModel GetViewModel()
		{
			// The lock makes concurrent first calls create a single view model.
			lock (this.accessLock)
			{
				if (this.viewModel == null)
				{
					this.viewModel = new LibraryFileConvertUploadViewModel();
				}
			}
			return this.viewModel;
		}

		private void UpdateViewModelForConversion(object sender, PropertyChangedEventArgs e)
		{
			var convertProgress = (FileConversionProgress)sender;
			int progressNum;
			if (e.PropertyName == "Percentage")
			{
				// Scales by 100 and truncates, so a Percentage of 0.456 becomes 45.
				progressNum = (int)(convertProgress.Percentage * 100);
				this.viewModel.Progress = progressNum;
			}
			else if (e.PropertyName == "ConversionState")
			{
				var statusStr = (string)null;
				// Stays null for every state but Preparing, meaning the current progress value is
				// kept.
				var percentageLowBound = (int?)null;
				switch (convertProgress.ConversionState)
				{
					case FileConversionStates.Preparing:
						statusStr = "Preparing...";
						// for preparing, reset the progress bound value
						percentageLowBound = 0;
						break;
					case FileConversionStates.Analysing:
						statusStr = "Analysing...";
						break;
					case FileConversionStates.Converting:
						statusStr = "Converting...";
						break;
					case FileConversionStates.Converted:
						statusStr = "Converted.";
						break;
					case FileConversionStates.Aborted:
						statusStr = "Conversion aborted.";
						break;
					case FileConversionStates.Cancelled:
						statusStr = "Conversion cancelled.";
						break;
					default:
						// Unknown states clear the message rather than leaving the previous one.
						statusStr = string.Empty;
						break;
				}
				this.viewModel.Message = statusStr;
				if (percentageLowBound.HasValue)
				{
					this.viewModel.Progress = percentageLowBound.Value;
				}
			}
			else if (e.PropertyName == "Exception")
			{
				// A notification that Exception was reset to null leaves the current message in
				// place.
				if (convertProgress.Exception != null)
				{
					var statusStr = (string)null;
					switch (convertProgress.ConversionState)
					{
						case FileConversionStates.Preparing:
							// The error text is combined with the state that was current when the
							// exception was reported.
							statusStr = string.Format("Preparing(error: {0})...", convertProgress.Exception.Message);
							break;
						case FileConversionStates.Analysing:
							statusStr = string.Format("Analysing(error: {0})...", convertProgress.Exception.Message);
							break;
						case FileConversionStates.Converting:
							statusStr = string.Format("Converting(error: {0})...", convertProgress.Exception.Message);
							break;
						case FileConversionStates.Converted:
							statusStr = string.Format("Converted(error: {0}).", convertProgress.Exception.Message);
							statusStr = "Converted.";
							break;
						case FileConversionStates.Aborted:
							statusStr = string.Format("Conversion aborted. Error: {0}.", convertProgress.Exception.Message);
							statusStr = "Conversion aborted.";
							break;
						case FileConversionStates.Cancelled:
							// A cancellation shows the plain cancelled message without the
							// exception text.
							statusStr = "Conversion cancelled.";
							break;
						default:
							statusStr = string.Empty;
							break;
					}
					this.viewModel.Message = statusStr;
				}
			}
		}

		/// <summary>
		/// Mirrors UpdateViewModelForConversion for upload progress, with Uploading in place of
		/// Analysing and Converting.
		/// </summary>
		private void UpdateViewModelForUpload(object sender, PropertyChangedEventArgs e)
		{
			var uploadProgress = (FileUploadProgress)sender;
			int progressNum;
			if (e.PropertyName == "Percentage")
			{
				progressNum = (int)(uploadProgress.Percentage * 100);
				this.viewModel.Progress = progressNum;
			}
			else if (e.PropertyName == "UploadState")
			{
				var statusStr = (string)null;
				var percentageLowBound = (int?)null;
				switch (uploadProgress.UploadState)
				{
					case FileUploadStates.Preparing:
						statusStr = "Preparing...";
						// for preparing, reset the progress bound value
						percentageLowBound = 0;
						break;
					case FileUploadStates.Uploading:
						statusStr = "Uploading...";
						break;
					case FileUploadStates.Uploaded:
						statusStr = "Uploaded.";
						break;
					case FileUploadStates.Aborted:
						statusStr = "Upload aborted.";
						break;
					case FileUploadStates.Cancelled:
						statusStr = "Upload cancelled.";
						break;
					default:
						statusStr = string.Empty;
						break;
				}
				this.viewModel.Message = statusStr;
				if (percentageLowBound.HasValue)
				{
					this.viewModel.Progress = percentageLowBound.Value;
				}
			}
			else if (e.PropertyName == "Exception" && uploadProgress.Exception != null)
			{
				var statusStr = (string)null;
				switch (uploadProgress.UploadState)
				{
					case FileUploadStates.Preparing:
						statusStr = string.Format("Preparing(error: {0})...", uploadProgress.Exception.Message);
						break;
					case FileUploadStates.Uploading:
						statusStr = string.Format("Uploading(error: {0})...", uploadProgress.Exception.Message);
						break;
					case FileUploadStates.Uploaded:
						statusStr = string.Format("Uploaded(error: {0}).", uploadProgress.Exception.Message);
						break;
					case FileUploadStates.Aborted:
						statusStr = string.Format("Upload aborted. Error: {0}.", uploadProgress.Exception.Message);
						break;
					case FileUploadStates.Cancelled:
						statusStr = "Upload cancelled.";
						break;
					default:
						statusStr = string.Empty;
						break;
				}
				this.viewModel.Message = statusStr;
			}
		}
		#endregion
		
		#region -- event handlers --
		/// <summary>
		/// Progress events may arrive on any thread; Dispatch runs the update synchronously on the
		/// UI thread, skips it when there is no Application, and swallows any exception from it.
		/// </summary>
		private void convertProgress_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (this.viewModel != null)
			{
				DispatchUtil.Dispatch(() => {
					UpdateViewModelForConversion(sender, e);
				});
			}
		}

		private void uploadProgress_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (this.viewModel != null)
			{
				// sender and e are captured by the lambda, so the update reads the progress
				// object's values at the time the dispatcher runs it.
				DispatchUtil.Dispatch(() => {
					UpdateViewModelForUpload(sender, e);
				});
			}
		}
		#endregion -- end of eventhandlers ---
		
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
					// Errors from disposing the container are swallowed so Dispose does not throw,
					// and the flag is set either way.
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
			// Suppressing finalization stops the finalizer from running the same path again.
			GC.SuppressFinalize(this);
		}

		#endregion

		/// <summary>
		/// Explicit implementation, so lookups through this controller go via an IServiceProvider
		/// reference; after services is null it returns null.
		/// </summary>
		object IServiceProvider.GetService(Type serviceType)
		{
			if (this.services != null)
			{
				return this.services.GetService(serviceType);
			}
			return null;
		}

		~LibraryFileConvertUploadViewModelController()
		{
			// Passes false, but Dispose(bool) runs the same steps for both values.
			this.Dispose(false);
		}
	}
}

/*
 * Drives an overall sync progress view model from two sources: the progress calculator's
 * ProcessProgressed events and the search progress's LastResult and SearchState changes. Unlike
 * the sibling controllers, the view model is created in the constructor, so no notification is
 * dropped for lack of it. Each path works out a percentage and a message, then writes both on the
 * dispatcher; whichever update arrives last is the one shown.
 */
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
using System.IO;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers
{
	/// <summary>
	/// The class which defines the controller for the LibraryRecordProgress view model
	/// </summary>
	internal class LibraryRecordProgressViewModelController : IDisposable, IServiceProvider
	{
		private bool disposed = false;
		private ServiceContainer services;
		private object accessLock;
		private LibraryRecordProgressViewModel viewModel;

		/// <summary>
		/// The initialization constructor
		/// </summary>
		/// <param name="parentProvider">The parent service provider</param>
		public LibraryRecordProgressViewModelController(IServiceProvider parentProvider)
		{
			this.services = new ServiceContainer(parentProvider);
			this.accessLock = new object();
			// Created eagerly, so GetViewModel needs no lock and never returns null.
			this.viewModel = new LibraryRecordProgressViewModel();

			var progressCalc = this.GetService<IProgressCalculator>();
			// The handler is attached before RaiseEvent is switched on, so the first raised event
			// is not missed.
			progressCalc.ProcessProgressed += new EventHandler<ProgressEventArgs>(progressCalculator_ProcessProgressed);
			// regiter event when progress calculator is enabled
			progressCalc.RaiseEvent = true;

			var searchProgress = this.GetService<FileSearchProgress>();
			searchProgress.PropertyChanged += new PropertyChangedEventHandler(searchProgress_PropertyChanged);
		}
		
		/// <summary>
		/// Return the view model of the controller
		/// </summary>
		/// <returns>the view model instance</returns>
		public LibraryViewModel GetViewModel()
		{
			return this.viewModel;
		}

		#region -- ProgressCalculator event handlers --
		private void progressCalculator_ProcessProgressed(object sender, ProgressEventArgs e)
		{
			var progressCalc = (IProgressCalculator)sender;
			var shouldSetProgress = false;
			int currentProgress = (int)e.CurrentProgress;
			int totalProgress = (int)e.TotalProgress;
			// A total of zero or less gives 0 instead of dividing; otherwise 3 of 8 gives 37,
			// truncated.
			int percentage = totalProgress <= 0 ? 0 : (int)((currentProgress * 100d)/totalProgress);
			var msg = (string)null;
			switch (e.State)
			{
			    // Failed leaves percentage and message as they were.
			    case ProgressEventArgs.States.Failed:
			        break;
				case ProgressEventArgs.States.Started:
					// Started forces 0 whatever the event counts say.
					percentage = 0;
					msg = string.Empty;
					shouldSetProgress = true;
					break;
				case ProgressEventArgs.States.Progressing:
					msg = string.Format("{0}/{1} videos processed", currentProgress, totalProgress);
					shouldSetProgress = true;
					break;
				case ProgressEventArgs.States.Completed:
					// Completed keeps the computed percentage rather than forcing 100.
					msg = "sync completed";
					shouldSetProgress = true;
					break;
			}
			if (shouldSetProgress)
			{
				// percentage and msg are locals captured by the lambda, so the values shown are
				// those computed here.
				DispatchUtil.Dispatch(()=>{
					this.viewModel.Percentage = percentage;
					this.viewModel.Message = msg;
				});
			}
		}
		
		private void searchProgress_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (this.viewModel != null)
			{
				// Any exception from the lookups or parsing below is swallowed, so it does not
				// reach the code that raised the search event.
				try
				{
					var searchProgress = (FileSearchProgress)sender;
					if (e.PropertyName == "LastResult")
					{
						UpdateSearchProgressByLastResult(searchProgress);
					}
					else if (e.PropertyName == "SearchState")
					{
						UpdateSearchProgressBySearchState(searchProgress);
					}
				}
				catch
				{
				}
			}
		}
		
		private void UpdateSearchProgressByLastResult(FileSearchProgress searchProgress)
		{
			var lastResult = searchProgress.LastResult;
			if (lastResult != null)
			{
				// The file name without extension is read as a numeric id: a path ending in
				// 1234.mp4 gives 1234, while a non-numeric name leaves 0 and the result is
				// ignored.
				var fileIdStr = Path.GetFileNameWithoutExtension(lastResult.FilePath);
				int fileId = 0;
				int.TryParse(fileIdStr, out fileId);

				if (fileId > 0)
				{
					var libraryInfoManager = this.GetService<ILibraryInfoManager>();
					int recordId = libraryInfoManager.GetRecordId(fileId);
					if (recordId > 0)
					{
						var recordIds = libraryInfoManager.GetRecordIds();
						// Counts record ids up to and including the current one, minus one, so the
						// current record is not yet counted: ids 5, 9 and 12 with recordId 9 give
						// 1, shown as 1/3 and 33 percent.
						var processedRecordIdCount = recordIds.Where(id => id <= recordId).Count() - 1;
						DispatchUtil.Dispatch(()=>{
							int totalCount = recordIds.Count();
							int processedCount = processedRecordIdCount;
							int percentage = (int)((processedRecordIdCount * 100d) / totalCount);
							
							this.viewModel.Percentage = percentage;
							this.viewModel.Message = string.Format("{0}/{1} videos processed", processedCount, totalCount);
						});
					}
				}
			}
		}
		
		private void UpdateSearchProgressBySearchState(FileSearchProgress searchProgress)
		{
			var shouldSetProgress = false;
			int percentage = 0;
			var msg = (string)null;
			switch (searchProgress.SearchState)
			{
				// None and Started both reset the display to 0 with an empty message.
				case FileSearchStates.None:
					percentage = 0;
					msg = string.Empty;
					shouldSetProgress = true;
					break;
				case FileSearchStates.Started:
					percentage = 0;
					msg = string.Empty;
					shouldSetProgress = true;
					break;
				case FileSearchStates.Completed:
					percentage = 100;
					msg = "sync completed";
					shouldSetProgress = true;
					break;
				// Aborted and Cancelled leave the display unchanged, so the last progress stays
				// visible.
				case FileSearchStates.Aborted:
					break;
				case FileSearchStates.Cancelled:
					break;
			}
			if (shouldSetProgress)
			{
				DispatchUtil.Dispatch(()=>{
					this.viewModel.Percentage = percentage;
					this.viewModel.Message = msg;
				});
			}
		}
		#endregion
		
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
					// Errors from disposing the container are swallowed, and the disposed flag is
					// set either way.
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

		/// <summary>
		/// Explicit implementation used by the GetService lookups above; returns null once services
		/// is null.
		/// </summary>
		object IServiceProvider.GetService(Type serviceType)
		{
			if (this.services != null)
			{
				return this.services.GetService(serviceType);
			}
			return null;
		}
	}
}

/*
 * Builds a tree of library models from a database reader, starting at a root category supplied by
 * the caller and recursing through its child categories, then their videos and each video's
 * chapters. Every node is created by a model controller taken from the service container, which
 * chains to the parent provider given to the constructor. A load runs either on the caller's
 * thread or on a thread pool thread. In both cases it raises ProcessStarted first, then
 * ProcessCompleted, or ProcessAborted when an exception escapes. Handlers run on whichever thread
 * performed the load.
 */
using System;
using System.Threading;
using System.ComponentModel.Design;
using ElvaRia.Upload.Components;

namespace ElvaRia.LocalCache.Manager.Controllers {
	using Models;
	using Interfaces;
	using ModelControllers;
	using DataAccess;
	using DataAccess.Models;

	//
	// Overview: A data manager for loading library data from the local database.
	//
	internal class LibraryDataManager : IDisposable, IServiceProvider, ILibraryDataManager {
		private bool disposed;
		private ServiceContainer services;

		private EventHandler<LibraryDataManagerEventArgs> processStartedEventHandler;
		event EventHandler<LibraryDataManagerEventArgs> ILibraryDataManager.ProcessStarted {
			add { this.processStartedEventHandler += value; }
			remove { this.processStartedEventHandler -= value; }
		}

		private EventHandler<LibraryDataManagerEventArgs> processCompletedEventHandler;
		event EventHandler<LibraryDataManagerEventArgs> ILibraryDataManager.ProcessCompleted {
			add { this.processCompletedEventHandler += value; }
			remove { this.processCompletedEventHandler -= value; }
		}

		private EventHandler<LibraryDataManagerEventArgs> processAbortedEventHandler;
		event EventHandler<LibraryDataManagerEventArgs> ILibraryDataManager.ProcessAborted {
			add { this.processAbortedEventHandler += value; }
			remove { this.processAbortedEventHandler -= value; }
		}

		#region IDisposable

		public void Dispose() {
			// "this.Dispose(true)" checks disposed state.
			this.Dispose(true);

			// Prevent the finalizer from running.
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// The service container is disposed whether this is called from Dispose or from the
		/// finalizer. Errors from that disposal are swallowed so the flag is still set, and later
		/// calls do nothing.
		/// </summary>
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

		#region ILibraryDataManager

		/// <summary>
		/// Runs on the caller's thread, so every event has already been raised by the time this
		/// returns.
		/// </summary>
		void ILibraryDataManager.LoadLibraryData(LibraryDataManagerParameter para) {
			// Just to call the method directly to wait it be done.
			LoadLibraryDataFromDataReader(para);
		}

		/// <summary>
		/// Returns at once, and the events are raised on a thread pool thread, so handlers that
		/// touch UI objects must dispatch to the UI thread themselves.
		/// </summary>
		void ILibraryDataManager.LoadLibraryDataAsync(LibraryDataManagerParameter para) {
			// Calls the method via the thread pool.
			ThreadPool.QueueUserWorkItem(LoadLibraryDataFromDataReader, para);
		}

		#endregion

		// Constructors.
		public LibraryDataManager(IServiceProvider parentProvider) {
			this.services = new ServiceContainer(parentProvider);
		}
		~LibraryDataManager() {
			// Do not change this code.
			//   Put cleanup code in Dispose(bool disposing) above.
			this.Dispose(false);
		}


		/// <summary>
		/// Each raiser passes this manager as sender, together with the single event args object
		/// created for the current load.
		/// </summary>
		private void OnProcessStarted(LibraryDataManagerEventArgs e) {
			if(this.processStartedEventHandler != null) {
				this.processStartedEventHandler(this, e);
			}
		}

		private void OnProcessCompleted(LibraryDataManagerEventArgs e) {
			if(this.processCompletedEventHandler != null) {
				this.processCompletedEventHandler(this, e);
			}
		}

		private void OnProcessAborted(LibraryDataManagerEventArgs e) {
			if(this.processAbortedEventHandler != null) {
				this.processAbortedEventHandler(this, e);
			}
		}

		private LibraryCategory CreateSingleLibraryCategory(CategoryData categoryData) {
			IModelController libraryCategoryController = ((IServiceProvider)this).GetService<LibraryCategoryController>();
			var libraryCategory = (LibraryCategory)libraryCategoryController.CreateModel(new LibraryCategoryController.Parameter {
				Id = categoryData.Id,
				ParentId = categoryData.ParentId,
				Title = categoryData.Title
			});

			return libraryCategory;
		}

		private LibraryVideo CreateLibraryVideo(VideoData videoData, LibraryCategory category) {
			IModelController libraryVideoController = ((IServiceProvider)this).GetService<LibraryVideoController>();
			// IsVideoObject is true only when ObjectType equals the Videos constant. Every other
			// type is treated as audio, which later picks GetAudioChapters. ParentId comes from
			// the data row; the category argument is not read.
			var libraryVideo = (LibraryVideo)libraryVideoController.CreateModel(new LibraryVideoController.Parameter {
				ParentId = videoData.ParentId,
				Id = videoData.Id,
				Selected = false,  // By default.
				Title = videoData.Title,
				TrackingCode = videoData.TrackingCode,
				IsVideoObject = (videoData.ObjectType == (int)FenviNor.CvDbConstants.CvObjectTypes.Videos ? true : false)
			});

			return libraryVideo;
		}

		private LibraryChapter CreateLibraryChapter(ChapterData chapterData, LibraryVideo video) {
			IModelController libraryChapterController = ((IServiceProvider)this).GetService<LibraryChapterController>();
			// ParentId is taken from the owning video's Id rather than from the chapter row.
			var libraryChapter = (LibraryChapter)libraryChapterController.CreateModel(new LibraryChapterController.Parameter {
				Id = chapterData.Id,
				ParentId = video.Id,
				Title = chapterData.Title,
				Extension = chapterData.FileExtension,
				ApproximateSize = chapterData.ApproximateSize,
				ChapterChecksum = chapterData.Checksum
			});

			return libraryChapter;
		}

		/// <summary>
		/// Each child is added to its parent before recursing, so the tree fills depth first. For a
		/// root with children A and B, all of A's subcategories and videos load before B is
		/// created.
		/// </summary>
		private void LoadCategories(LibraryCategory category) {
			var cvdbDataReader = ((IServiceProvider)this).GetService<ICvdbDataReader>();
			var categories = cvdbDataReader.GetChildCategories(category.Id);
			LibraryCategory singleCategory;

			foreach(var currentCategory in categories) {
				singleCategory = CreateSingleLibraryCategory(currentCategory);
				category.LibraryCategories.Add(singleCategory);

				LoadCategoriesAndVideos(singleCategory);
			}
		}

		private void LoadChapters(LibraryVideo video) {
			var cvdbDataReader = ((IServiceProvider)this).GetService<ICvdbDataReader>();
			var chapters = (ChapterData[])null;
			if(video.IsVideoObject) {
				chapters = cvdbDataReader.GetVideoChapters(video.Id);  // For video.
			}
			else {
				chapters = cvdbDataReader.GetAudioChapters(video.Id);  // For audio resource.
			}
			LibraryChapter chapter;
			foreach(var currentChapter in chapters) {
				chapter = CreateLibraryChapter(currentChapter, video);
				video.LibraryChapters.Add(chapter);
			}
		}

		private void LoadVideos(LibraryCategory category) {
			var cvdbDataReader = ((IServiceProvider)this).GetService<ICvdbDataReader>();
			var videos = cvdbDataReader.GetChildVideos(category.Id);
			LibraryVideo video;
			foreach(var currentVideo in videos) {
				video = CreateLibraryVideo(currentVideo, category);
				// Chapters are loaded before the video is added, so the video enters the
				// category's list already complete.
				LoadChapters(video);
				category.LibraryVideos.Add(video);
			}
		}

		/// <summary>
		/// At each level child categories load before videos. This recursion with LoadCategories
		/// ends at a category with no child categories.
		/// </summary>
		private void LoadCategoriesAndVideos(LibraryCategory category) {
			LoadCategories(category);
			LoadVideos(category);
		}

		/// <summary>
		/// Takes object so it can serve as a thread pool callback. The cast happens before the try,
		/// so a parameter of the wrong type throws rather than raising ProcessAborted.
		/// </summary>
		private void LoadLibraryDataFromDataReader(object state) {
			var para = (LibraryDataManagerParameter)state;

			var eventArgs = new LibraryDataManagerEventArgs {
				Parameter = para
			};

			try {
				OnProcessStarted(eventArgs);

				// To make sure it has been activated.
				var cvdbDataReader = ((IServiceProvider)this).GetService<ICvdbDataReader>();

				// Passes the root category under Root.
				// Pass the reference by default or of a new instance object.
				var rootCategory = para.RootLibraryCategoryModel;

				// The root model is filled in place, so the caller reads the results from the same
				// object it passed in; nothing is returned.
				LoadCategoriesAndVideos(rootCategory);

				OnProcessCompleted(eventArgs);
			}
			catch(Exception ex) {
				// Terminates process when there is any exception.
				eventArgs.Exception = ex;
				// Any exception lands here, including one thrown by a ProcessStarted or
				// ProcessCompleted handler. Nodes added before the failure stay in the tree.
				OnProcessAborted(eventArgs);
			}
		}
	}
}

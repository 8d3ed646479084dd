/*
 * Downloads one purchased media package over HTTP into a local file and then imports it into the
 * media store share folder. beginDownload streams the response in 8 KB chunks and resumes from
 * whatever is already on disk. BeginImportToShareFolder verifies the package, refreshes its
 * details from the MediaStoreService, copies it to the share, saves asset info and reports success
 * to the service. BeginDownload and BeginImport each start a background thread. Pause and
 * CancelOperation only change State, which the download loop checks after every chunk. State
 * changes raise StateChanged through setStateWithException, and progress raises ProgressChanged
 * through fireProgressEvent, both on whichever thread made the change.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Net;
using System.Data.OleDb;
using System.Web;
using System.Globalization;
using XPTable.Models;
using XPTable.Editors;
using XPTable.Events;
using FenviNor;
using ElvaRia.MediaStore.Components;
using ElvaRia.MediaStore.Manager.Helpers;
using System.Linq;
using ElvaRia.Components.CommonFolder;
using ElvaRia.Components.CommonFolder.Controllers;
using ElvaRia.Components.CommonFolder.Models;
using System.ComponentModel.Design;
using ElvaRia.MediaStore.Manager.StoreService;

namespace ElvaRia.MediaStore.Manager
{
	public delegate void DownloadItemStateChangedHandler(object sender, DownloadItemStateChangedEventArgs e);
	public delegate void DownloadItemProgressChangedHandler(object sender, DownloadItemProgressChangedEventArgs e);

	/// <summary>
	/// IDisplayer is implemented explicitly so that the share importer, which receives this object
	/// through a ServiceContainer, can push progress and messages into the same ProgressChanged
	/// stream the download uses.
	/// </summary>
	public class DownloadItem : IDisposable, IDisplayer
	{
		/// <summary>
		/// Sent as the tid query value, passed as the transaction guid to relayDownloadSuccess, and
		/// carried in every state and progress event so listeners can tell items apart.
		/// </summary>
		public string Id { get; set; }
		public string AssetId { get; set; }
		public string PriceId { get; set; }
		public string PackageGuid { get; set; }
		public string UserId { get; set; }
		public string PurchaseOrderId { get; set; }
		public string Date { get; set; }
		public string Title { get; set; }
		public string RoyaltyId { get; set; }
		public string Url { get; set; }
		/// <summary>
		/// Local file that receives the download and is later read as the package. If it is empty
		/// when the download starts, a temp file is created. Existing content is reused for
		/// resuming, and DeleteFile removes it.
		/// </summary>
		public string FilenamePath { get; set; }
		public string DatabasePath { get; set; }
		public string BinaryDataPath { get; set; }
		[Obsolete("Package data will be copied to the media store share folder.")]
		public int TargetFolderId { get; set; }
		public string LicenceKey { get; set; }
		/// <summary>
		/// Total expected size in bytes, including bytes already on disk before this request. It is
		/// the divisor for Progress and is copied into each progress event.
		/// </summary>
		public double ContentLength { get; set; }

		[Obsolete("Since the package data will be copied to the media store share folder, " +
		"video ID will not be generated.")]
		public int VideoId { get; private set; }
		/// <summary>
		/// Fraction of ContentLength received, normally 0 to 1. During import it is also written
		/// through IDisplayer.Progress by the importer.
		/// </summary>
		public double Progress { get; private set; }
		/// <summary>
		/// Bytes counted as already downloaded. It is seeded from the file length minus the 8 KB
		/// overlap, sent to the server as seek, and then increased by each chunk read.
		/// </summary>
		public long BytesRead { get; private set; }
		/// <summary>
		/// Changed through SetState or setStateWithException so that each change raises
		/// StateChanged. The one exception is Initialise, which assigns it directly.
		/// </summary>
		public DownloadItemState State { get; private set; }

		[Obsolete("Package data will be copied to the media store share folder.")]
		public ClkPackage Package { get; private set; }
		/// <summary>
		/// Replaced on every BeginDownload call, so it refers only to the most recently started
		/// download thread.
		/// </summary>
		public Thread DownloadThread { get; private set; }
		public Thread ImportThread { get; private set; }
		public bool Disposed { get; private set; }

		/// <summary>
		/// Write-only shorthand for a state change that carries no error.
		/// </summary>
		private DownloadItemState SetState
		{
			set
			{
				setStateWithException(value, null);
			}
		}

		/// <summary>
		/// Assigns State before building the event args, so handlers that read State see the new
		/// value. The event is raised synchronously on the calling thread, which is often a worker
		/// thread.
		/// </summary>
		private void setStateWithException(DownloadItemState newState, Exception ex)
		{
			State = newState;
			DownloadItemStateChangedEventArgs e = new DownloadItemStateChangedEventArgs(Id, State);
			e.FilenamePath = FilenamePath;
			e.AssetId = AssetId;
			e.Error = ex;
			OnStateChanged(e);
		}

		/// <summary>
		/// Leaves Url and the purchase identifiers unset. They must be assigned before
		/// BeginDownload, because beginDownload builds the request from them.
		/// </summary>
		public DownloadItem()
		{
			Initialise();
		}

		/// <summary>
		/// GetTempFileName creates an empty file, so the first download starts at offset 0. The -1
		/// target folder is accepted by Initialise but not stored.
		/// </summary>
		public DownloadItem(string url)
		{
			string savePath = System.IO.Path.GetTempFileName();
			Initialise(url, savePath, -1);
		}

		/// <summary>
		/// Sets State directly rather than through SetState, so constructing an item raises no
		/// StateChanged event.
		/// </summary>
		private void Initialise()
		{
			FilenamePath = String.Empty;
			DatabasePath = String.Empty;
			BinaryDataPath = String.Empty;
			State = DownloadItemState.Pending;
			Progress = 0;
			Disposed = false;
		}

		private void Initialise(string url, string savePath, int targetFolder)
		{
			Initialise();
			Url = url;
			FilenamePath = savePath;
		}

		/// <summary>
		/// Subscribed in beginImport but does nothing. Completion on that path is signalled by
		/// beginImport setting ImportComplete itself.
		/// </summary>
		private void cpPackage_ImportCompleted(object sender, FenviNor.ElvaRiaPackageImportCompletedEventArgs e)
		{

		}

		/// <summary>
		/// Forwards the package library's import progress as this item's own Progress and raises
		/// ProgressChanged.
		/// </summary>
		private void cpPackage_ProgressChanged(object sender, FenviNor.ElvaRiaPackageImportProgressChangedEventArgs e)
		{
			Progress = e.Progress;
			fireProgressEvent();
		}

		/// <summary>
		/// Replaces the library's error with a fixed message. Nothing from the event args is passed
		/// on to listeners.
		/// </summary>
		private void cpPackage_ImportError(object sender, FenviNor.ElvaRiaPackageImportErrorEventArgs e)
		{
			string message = "Failed to import the video file. Possibly caused by corrupted file.";
			setStateWithException(DownloadItemState.Failed, new Exception(message));
		}

		public event DownloadItemStateChangedHandler StateChanged;

		/// <summary>
		/// The null check skips raising when no handler is attached.
		/// </summary>
		protected void OnStateChanged(DownloadItemStateChangedEventArgs e)
		{
			if (StateChanged != null)
			{
				StateChanged(this, e);
			}
		}

		public event DownloadItemProgressChangedHandler ProgressChanged;

		protected void OnProgressChanged(DownloadItemProgressChangedEventArgs e)
		{
			if (ProgressChanged != null)
			{
				ProgressChanged(this, e);
			}
		}

		#region Dispose
		/// <summary>
		/// Only marks the item as disposed. Running threads and the downloaded file are left as
		/// they are.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		private void Dispose(bool disposing)
		{
			if (!this.Disposed)
			{
				Disposed = true;
			}
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Raises Downloading on the caller's thread so listeners see it at once. The worker raises
		/// it again when it starts, so StateChanged fires twice. The method returns without waiting
		/// for the download.
		/// </summary>
		public void BeginDownload()
		{
			SetState = DownloadItemState.Downloading;

			ThreadStart ts = new ThreadStart(beginDownload);
			// The GUID in "N" format, upper-cased, gives each thread a distinct name.
			string thdName = "ElvaRia.MediaStore.Manager.Classes.DownloadItem.Thread:" + Guid.NewGuid().ToString("N").ToUpper();
			DownloadThread = new Thread(ts);
			DownloadThread.Name = thdName;
			// As a background thread it does not keep the process alive on exit, and it runs at
			// lowest priority.
			DownloadThread.IsBackground = true;
			DownloadThread.Priority = System.Threading.ThreadPriority.Lowest;
			DownloadThread.Start();
		}

		/// <summary>
		/// The only guard against starting twice is the Importing check. A second call while the
		/// item is in any other state starts another import thread.
		/// </summary>
		public void BeginImport()
		{
			if (State == DownloadItemState.Importing)
			{
				return;
			}
			SetState = DownloadItemState.Importing;

			ThreadStart ts = new ThreadStart(BeginImportToShareFolder);
			string thdName = "ElvaRia.MediaStore.Manager.Classes.DownloadItem.Thread:" + Guid.NewGuid().ToString("N").ToUpper();
			ImportThread = new Thread(ts);
			ImportThread.Name = thdName;
			ImportThread.IsBackground = true;
			ImportThread.Priority = System.Threading.ThreadPriority.Lowest;
			ImportThread.Start();
		}

		/// <summary>
		/// Only sets State. The download loop notices it after finishing the current chunk, closes
		/// its streams and leaves the partial file in place, so a later BeginDownload resumes from
		/// it.
		/// </summary>
		public void Pause()
		{
			SetState = DownloadItemState.Paused;
		}

		public void Queue()
		{
			SetState = DownloadItemState.QueuedForImport;
		}

		public void QueueForDownload()
		{
			SetState = DownloadItemState.QueuedForDownload;
		}

		/// <summary>
		/// The download loop reacts to this state by calling DeleteFile and stopping. The import
		/// thread does not check State.
		/// </summary>
		public void CancelOperation()
		{
			SetState = DownloadItemState.Cancelled;
		}

		/// <summary>
		/// A missing path or missing file returns quietly. A failed delete is logged and not
		/// thrown. FilenamePath keeps its value in every case.
		/// </summary>
		public void DeleteFile()
		{
			if (String.IsNullOrEmpty(FilenamePath))
			{
				return;
			}
			FileInfo downloadedFileInfo = new FileInfo(FilenamePath);
			if(!downloadedFileInfo.Exists)
			{
				return;
			}
			try
			{
				downloadedFileInfo.Delete();
			}
			catch (Exception dex)
			{
				string dmsg = "Cannot delete file : " + FilenamePath;
                MsUtilLog.RecordMessage(dex, dmsg,"{0A73871B-6344-4233-8C03-7EB1B0E68310}");
			}
		}

		/// <summary>
		/// Only raises ClearedRemoved. Any actual removal is left to StateChanged handlers.
		/// </summary>
		public void Remove()
		{
			SetState = DownloadItemState.ClearedRemoved;
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Opens the local file, builds a request carrying the resume offset, reads the response in
		/// 8 KB chunks into the file and finally raises DownloadComplete. Each failure step logs,
		/// closes whatever it opened, raises Failed with a short message and returns, so no
		/// exception escapes the thread.
		/// </summary>
		private void beginDownload()
		{
			SetState = DownloadItemState.Downloading;

			//
			// ready the file for download
			//
			
			FileStream fileStream = null;
			Stream responseStream = null;
			long bytesRead;

			try
			{
				//
				// if the file already exists we'll seek to the end and start from there
				// to make this more eficcient we allow overlap (8k), just in case something
				// got buggered on the last read
				//
				if (String.IsNullOrEmpty(FilenamePath))
				{
					FilenamePath = Path.GetTempFileName();
				}
				// OpenOrCreate keeps existing bytes, which is what makes resuming possible.
				fileStream = new FileStream(FilenamePath, FileMode.OpenOrCreate);
				bytesRead = fileStream.Length;
				// Worked example: a 100000-byte file gives 91808, so writing restarts there and
				// the last 8192 bytes are fetched again. A 5000-byte file goes negative and is
				// clamped to 0.
				bytesRead -= 8192; // overlap 8k
				if (bytesRead < 0)
				{
					bytesRead = 0;
				}
				fileStream.Seek(bytesRead, SeekOrigin.Begin);
				//
				// keep track of the number of bytes we already have on-disk
				// and seed the bytesRead counter to leave out our overlap
				//
				BytesRead = bytesRead;
			}
			catch (Exception ex)
			{
				string msg = "Could not open/create " + FilenamePath;
                MsUtilLog.RecordMessage(ex, msg,"{65FA4AC9-F5F8-4b38-B47F-915781B6AACE}");
				if (fileStream != null)
				{
					fileStream.Close();
				}
				string err = "Unable to create or open existing temporary file for download.";
				setStateWithException(DownloadItemState.Failed, new Exception(err));
				return;
			}

			//
			// request the file from the stream server
			//
			string url = this.Url +
				string.Format("?aid={0}&pid={1}&uid={2}&lic={3}&tid={4}&pkgid={5}&seek={6}&ord={7}",
				AssetId, PriceId, UserId, LicenceKey, Id, PackageGuid, BytesRead, PurchaseOrderId);
			// Reads request at most 8192 bytes, so one byte of the 8193-byte buffer is never
			// filled.
			int readThisTime;
			byte[] buffer = new byte[8192 + 1];
			HttpWebRequest httpWebRequest = null;
			WebResponse httpWebResponse = null;
			try
			{
				//
				// create the webrequest with a location to stream from
				// and a range offset to use. In this case we know how much
				// we need in order to resume the download
				//
				httpWebRequest = WebRequestFactory.CreateWebRequest(url);
			}
			catch (Exception ex)
			{
				// Reports a timeout of 0 when the factory threw before returning a request.
				string msg = String.Format("Could not create WebRequest within {0}ms. {1}", httpWebRequest != null ? httpWebRequest.Timeout : 0, this.Url);
                MsUtilLog.RecordMessage(ex, msg,"{00D26DD8-8615-463a-80A0-C66FE4175FE1}");
				if (httpWebRequest != null)
				{
					httpWebRequest.Abort();
				}
				if (fileStream != null)
				{
					fileStream.Close();
				}
				string err = "Failed to initiate a web request.";
				setStateWithException(DownloadItemState.Failed, new Exception(err));

				return;
			}
			try
			{
				//
				// actually return the response data as a stream
				//
				httpWebResponse = httpWebRequest.GetResponse();
				responseStream = httpWebResponse.GetResponseStream();
			}
			catch (Exception ex)
			{
				string msg = "Failed to get a response from the server: " + this.Url;
                MsUtilLog.RecordMessage(ex, msg,"{73BAB617-C4EB-4ad3-AE0D-68CC69D2F3BF}");
				if (responseStream != null)
				{
					responseStream.Close();
				}
				if (httpWebResponse != null)
				{
					httpWebResponse.Close();
				}
				httpWebRequest.Abort();
				if (fileStream != null)
				{
					fileStream.Close();
				}
				string err = "Download request received no response from the file server.";
				setStateWithException(DownloadItemState.Failed, new Exception(err));
				return;
			}

			//
			// keep track of the expected bytes(length of file) or
			// the length of the file equals one less than what we already have
			// or the length of the responsestream is 0
			//
			try
			{
				// The response length covers only the bytes from the seek offset on. ContentLength
				// is -1 when the header is absent, and the <= 0 check treats that the same as an
				// empty body. Example: with 91808 bytes on disk and a response of 408192, the
				// total becomes 500000.
				ContentLength = Convert.ToDouble(httpWebResponse.ContentLength);
				if (ContentLength <= 0)
				{
					string emsg = "The response received from the server was empty: " + this.Url;
					MsUtilLog.RecordMessage(new Exception(), emsg,"{D05BEBEC-602F-44e3-BA5E-95F1708C1C59}");

					if (responseStream != null)
					{
						responseStream.Close();
					}
					if (httpWebResponse != null)
					{
						httpWebResponse.Close();
					}
					httpWebRequest.Abort();
					if (fileStream != null)
					{
						fileStream.Close();
					}
					string err = "Download request received an empty response from file server.";
					setStateWithException(DownloadItemState.Failed, new Exception(err));
					return;
				}
				// The response holds the bytes from the seek offset on, so the whole length also
				// counts the bytes already on disk.
				ContentLength += BytesRead;
			}
			catch (Exception ex)
			{
				string msgc = "Failed to retrieve response content length: " + this.Url;
                MsUtilLog.RecordMessage(ex, msgc,"{142DE139-81F5-4929-BDE9-4B7A00ECA618}");

				if (responseStream != null)
				{
					responseStream.Close();
				}
				if (httpWebResponse != null)
				{
					httpWebResponse.Close();
				}
				httpWebRequest.Abort();
				if (fileStream != null)
				{
					fileStream.Close();
				}
				string err = "Failed on calculating response content length.";
				setStateWithException(DownloadItemState.Failed, new Exception(err));
				return;
			}


			// Progress value at the last raised progress event, used to throttle the events.
			double lastP = 0;
			try
			{
				//
				// if we have a response lets continue to read the stream and write
				// the contents to disk, we'll allow for mid-stream cancel here also
				//
				do
				{
				    readThisTime = responseStream.Read(buffer, 0, 8192);
				    fileStream.Write(buffer, 0, readThisTime);
				    // The check runs before the counters are updated for this chunk, so each event
				    // reports the previous chunk's progress. Events fire on every chunk while
				    // Progress is 0, and afterwards each time progress has moved more than 1
				    // percent since the last event. For 500000 bytes each 8192-byte chunk is about
				    // 1.6 percent, so every chunk fires. For 10 MB a chunk is about 0.08 percent,
				    // so roughly every 13th chunk fires.
				    if (((Progress - lastP) > 0.01) || (Progress == 0))
				    {
				        fireProgressEvent();
				        lastP = Progress;
				    }
				    BytesRead += readThisTime;
				    // ContentLength is a double, so this is a real division and not an integer
				    // one.
				    Progress = BytesRead / ContentLength;

                    // Cancelled was already raised by CancelOperation, so this path stops without
                    // raising another state.
                    if (State == DownloadItemState.Cancelled)
                    {
                        DeleteFile();
                        if (responseStream != null)
                        {
                            responseStream.Close();
                        }
                        if (httpWebResponse != null)
                        {
                            httpWebResponse.Close();
                        }
                        httpWebRequest.Abort();
                        if (fileStream != null)
                        {
                            fileStream.Close();
                        }
                        return;
                    }
				    // Leaves State as Paused and the file on disk. BeginDownload can then resume
				    // from the current file length.
				    if (State == DownloadItemState.Paused)
				    {
				        if (responseStream != null)
				        {
				            responseStream.Close();
				        }
				        if (httpWebResponse != null)
				        {
				            httpWebResponse.Close();
				        }
				        httpWebRequest.Abort();
				        if (fileStream != null)
				        {
				            fileStream.Close();
				        }
				        return;
				    }
				} while (readThisTime > 0 && Progress < 1);
			}
			catch (Exception ex)
			{
				string msg = "The download progress has failed at " +
				    Progress.ToString("#0.##%", CultureInfo.InvariantCulture) + ": " +
				    this.Url;
                MsUtilLog.RecordMessage(ex, msg, "{E13C3699-6A1A-4c77-947A-CCEF90512593}");
				if (responseStream != null)
				    {
				        responseStream.Close();
				    }
				if (httpWebResponse != null)
				    {
				        httpWebResponse.Close();
				    }
				httpWebRequest.Abort();

				if (fileStream != null)
				    {
				        fileStream.Close();
				    }
				
				// Only the exception message is kept in the Failed event, not its type or stack.
				string err = ex.Message;
				setStateWithException(DownloadItemState.Failed, new Exception(err));

				return;
			}
			// DownloadComplete is raised only after both streams close without error.
			try
			{
				//
				// make sure we clean up on this side
				//
				fileStream.Close();
				responseStream.Close();
			}
			catch (Exception ex)
			{
			    MsUtilLog.RecordMessage(ex, "Unknown failure when finishing download progress.", "{8C9C254D-4767-47ba-8F48-4BE523BEDEE7}");
				string err = "Failed upon finishing download progress.";
				setStateWithException(DownloadItemState.Failed, new Exception(err));

				return;
			}
			SetState = DownloadItemState.DownloadComplete;
		}

		/// <summary>
		/// Import into the local library database. It first reports success to the service, then
		/// reads the package title as a corruption check, saves the package to the library, updates
		/// licence details, copies the service details into the database, and finally raises
		/// ImportComplete and disposes the package.
		/// </summary>
		[Obsolete("Package data will be copied to the media store share folder.")]
		private void beginImport()
        {
            SetState = DownloadItemState.Importing;
			//
			// Call the web service to notify it of successful download
			//
			relayDownloadSuccess(Id, UserId, AssetId, PriceId);

            //
            // open the contents of the downloaded file to retrieve the video title
            // then call the import method
            //
            ClkPackage tempPackage = new ClkPackage();
            // The package is read only to obtain its title and is disposed straight away. An empty
            // title is treated as a corrupt file.
            tempPackage.ReadClk(FilenamePath, false);
            string title = tempPackage.Title;
            tempPackage.Dispose();

            if (title.Length <= 0)
            //
            // file is corrupted or something went wrong
            //
			{
                MsUtilLog.RecordMessage(null,"Failed to load video content.","{83E2BE95-897A-4b2c-9092-2C8FE8653B61}");
				string umsg = "Failed to load video content. Possibly caused by corrupted file.";
                setStateWithException(DownloadItemState.Failed, new Exception(umsg));
				
				return;
			}
            //
            // import the file into the media library
            //
            Package = new ClkPackage();
            Package.IgnoreExtension = true;
            Package.ImportCompleted += cpPackage_ImportCompleted;
            Package.ProgressChanged += cpPackage_ProgressChanged;
            Package.ImportError += cpPackage_ImportError;
            // The progress and error handlers attached above are raised by this call while the
            // package is saved.
            Package.SaveToLibrary(TargetFolderId, FilenamePath, ManagerPersistentData.DatabasePath, ManagerPersistentData.BinaryDataPath, ManagerPersistentData.LocalCacheDataPath);
            // The library assigns the ID during SaveToLibrary, and it becomes the row key for the
            // later updates.
            VideoId = Package.ID;
            if (Package.ID <= 0)
            {
                MsUtilLog.RecordMessage(null,"Failed to import video content.","{2127BE02-F2A8-41db-88E3-F6E891E94E60}");
				string umsg = "Failed to import video content. Possibly caused by corrupted file.";
                setStateWithException(DownloadItemState.Failed, new Exception(umsg));
            }
            CvdbWriter cvdbWriter = new CvdbWriter(ManagerPersistentData.DatabasePath);
            cvdbWriter.UpdateElvaRiaLicenseDetails(Package.ID);
            //
            // call the web service to retrieve the asset detail & update local database
            //
            updateVideoDetails(AssetId, TargetFolderId, VideoId, ManagerPersistentData.DatabasePath, ManagerPersistentData.BinaryDataPath);
            //
            // notify complete
            //
            SetState = DownloadItemState.ImportComplete;
            Package.Dispose();
        }


        /// <summary>
        /// Order matters: verify, read package, fetch service details, update package, copy to
        /// share, save asset info, report success, then raise ImportComplete. Any exception in
        /// these steps skips the rest and raises Failed carrying the original exception, so success
        /// is reported to the service only after the copy and the save.
        /// </summary>
        private void BeginImportToShareFolder()
        {
            try
            {
                SetState = DownloadItemState.Importing;

                //
                // Open the downloaded file, verify the file and read it asset title
                //
                string filePath = FilenamePath;
                // Throws when the file is missing, empty or has no title, which sends control
                // straight to the catch below.
                VerifyPackageFile(filePath);

                //
                // Initialize objects and services for import
                //
                ServiceContainer serviceContainer = new ServiceContainer();
                // Registers this item as the IDisplayer, so importer progress set through
                // IDisplayer.Progress raises this item's ProgressChanged.
                serviceContainer.AddService(typeof(IDisplayer), this);

                using (ClkPackage pkg = new ClkPackage())
                using (ShareDataImporter importer = new ShareDataImporter(serviceContainer))
                {
                    //
                    // Retrieve asset info from the webservice and 
                    // then update the downloaded file's data
                    // int the package.
                    //
                    pkg.ReadClk(filePath, extractContent: false);
                    // Throws when the service returns null, ending the import before anything is
                    // copied.
                    DetailedAsset asset = GetMediaStoreAsset(AssetId);
                    // Service values overwrite the package's own details before the copy, so the
                    // share receives the refreshed metadata.
                    UpdatePackageDetails(asset, pkg);

                    //
                    // Set the information required for import.
                    //
                    ImportContext context = new ImportContext
                    {
                        BaseName = ShareDataImporter.GetFileName(AssetId),
                        BinaryDirPath = ManagerPersistentData.BinaryDataPath,
                        LocalRefFactor = 0x23b2,
                        Package = pkg,
                        ShareFolderName = MediaStoreFolder.Instance.Path,
                    };

                    //
                    // Then, copy the package to the media store share folder.
                    //
                    string destDirPath = importer.CopyPackageToShare(context);

                    //
                    // Last thing to do on import is syncing with Media Store.
                    // Save the asset info with the path to the Media Store share folder.
                    //
                    SaveMediaStoreAssetInfo(asset, destDirPath);
                }

                //
                // Call the web service to notify it of successful download
                //
                relayDownloadSuccess(Id, UserId, AssetId, PriceId);

                //
                // notify complete
                //
                SetState = DownloadItemState.ImportComplete;
            }
            catch (Exception ex)
            {
                // Logged with a null message, so the log record relies on the exception and the
                // tag.
                MsUtilLog.RecordMessage(ex, null, "{A4E44592-0C21-4AC2-B5C5-69722650115D}");
                setStateWithException(DownloadItemState.Failed, ex);
            }
        }

        /// <summary>
        /// Failures are logged and swallowed. Because of this, the callers still go on to raise
        /// ImportComplete when the service call fails.
        /// </summary>
        private void relayDownloadSuccess(string transactionGuid, string userGuid, string assetGuid, string priceGuid)
        {
            try
            {
                using (MediaStoreService msService = new MediaStoreService())
                {
                    msService.CommitSuccessfulDownload(transactionGuid, userGuid, assetGuid, priceGuid);
                }
            }
            catch (Exception ex)
            {
                string msg = "The download success could not be relayed: [asset=" + assetGuid + " user=" + userGuid + " transaction=" + transactionGuid + "]";
                MsUtilLog.RecordMessage(ex, msg, "{5EBAFB75-48C5-4dd6-AE3E-30CE812B51DA}");
            }
        }

        /// <summary>
        /// Fetches the asset from the service, normalises newlines in its title and description,
        /// writes those details into the CV_Videos row through the Jet OLE DB provider, then
        /// updates the tags. Any failure is logged only, so the caller still completes the import.
        /// </summary>
        private void updateVideoDetails(string assetGuid, int categoryId, int videoId, string databasePath, string binaryDataPath)
        {
            try
            {
                DetailedAsset asset = null;
                // set datasource for new media item
                using (MediaStoreService msService = new MediaStoreService())
                {
                    asset = msService.GetDetailedAsset(assetGuid);
                }
                // Each "\n" in the service text becomes Environment.NewLine before import.
                asset.Description = StringHelper.FormatNewline(asset.Description);
                asset.Title = StringHelper.FormatNewline(asset.Title);
                string updateSql = "\r\nUpdate CV_Videos\r\nSET CategoryID = [categoryIdParam]\r\n    , VideoTitle = [titleParam]\r\n    , Duration = [durationParam]\r\n    , ProdYear = [yearParam]\r\n    , ItemCode = [itemCodeParam]\r\n    , Publisher = [publisherParam]\r\n    , AudienceRatingID = [classificationParam]\r\n    , Description = [descriptionParam]\r\nWHERE ID = [videoIdParam];\r\n                ";
                //
                // open the database locally and update the misc details (thats not syncd when creating the asset)
                //

                OleDbConnection oledbConn = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + databasePath);
                oledbConn.Open();
                // OLE DB binds parameters by position, not by name. The AddWithValue calls below
                // must stay in the same order as the placeholders in updateSql.
                OleDbCommand oledbCmd = new OleDbCommand(updateSql, oledbConn);
                // category id
                oledbCmd.Parameters.AddWithValue("categoryIdParam", categoryId);
                // title
                oledbCmd.Parameters.AddWithValue("titleParam", asset.Title);
                // duration
                oledbCmd.Parameters.AddWithValue("durationParam", asset.Duration);
                // year
                oledbCmd.Parameters.AddWithValue("yearParam", asset.ProductionYear);
                // item code
                oledbCmd.Parameters.AddWithValue("itemCodeParam", asset.ItemCode);
                // publisher
                oledbCmd.Parameters.AddWithValue("publisherParam", asset.Publisher);
                // classification
                oledbCmd.Parameters.AddWithValue("classificationParam", RatingHelper.GetRatingId(asset.Classification));
                // description
                oledbCmd.Parameters.AddWithValue("descriptionParam", asset.Description);
                // video id
                oledbCmd.Parameters.AddWithValue("@videoIdParam", videoId);

                // The tags are updated only after this update has succeeded and the connection is
                // closed.
                oledbCmd.ExecuteNonQuery();
                if (oledbConn != null)
                {
                    oledbConn.Close();
                }
                //
                // update tags
                //
                updateTags(videoId, asset.TagsString);
            }
            catch (Exception ex)
            {
                MsUtilLog.RecordMessage(ex, "Failed to update video details through web service.","{33D51348-A65A-41AD-8C5B-8B4A68C0083E}");
            }
        }

        /// <summary>
        /// Turns a null result from the service into an exception, so callers never receive a null
        /// asset.
        /// </summary>
        private DetailedAsset GetMediaStoreAsset(string assetId)
        {
            using (MediaStoreService msService = new MediaStoreService())
            {
                DetailedAsset asset = msService.GetDetailedAsset(assetId);
                if (asset == null)
                {
                    throw new Exception("Couldn't sync video info with remote service.");
                }
                return asset;
            }
        }

        /// <summary>
        /// Only non-empty service fields overwrite the package, so missing values keep whatever the
        /// package file held. Title and description get the same newline formatting as in
        /// updateVideoDetails.
        /// </summary>
        private void UpdatePackageDetails(DetailedAsset asset, ClkPackage clkPkg)
        {
            if (!string.IsNullOrEmpty(asset.Title))
            {
                string formattedTitle = StringHelper.FormatNewline(asset.Title);
                clkPkg.Title = formattedTitle;
            }
            if (!string.IsNullOrEmpty(asset.Duration))
            {
                clkPkg.Duration = asset.Duration;
            }
            if (!string.IsNullOrEmpty(asset.ProductionYear))
            {
                clkPkg.Year = asset.ProductionYear;
            }
            if (!string.IsNullOrEmpty(asset.ItemCode))
            {
                clkPkg.Identifier = asset.ItemCode;
            }
            if (!string.IsNullOrEmpty(asset.Publisher))
            {
                clkPkg.Publisher = asset.Publisher;
            }
            if (!string.IsNullOrEmpty(asset.Classification))
            {
                clkPkg.AudienceRatingID = RatingHelper.GetRatingId(asset.Classification);
            }
            if (!string.IsNullOrEmpty(asset.Description))
            {
                clkPkg.Description = StringHelper.FormatNewline(asset.Description);
            }
            if (!string.IsNullOrEmpty(asset.SeriesName))
            {
                // SeriesID 0 goes together with a new CvSeries that has only a name, instead of an
                // existing series record.
                clkPkg.SeriesID = 0;
                clkPkg.Series = new CvSeries { Name = asset.SeriesName };
            }
            if (!string.IsNullOrEmpty(asset.TagsString))
            {
                // Example: " b, a,,b " splits into four parts. Trimming and dropping blanks gives
                // b, a, b, Distinct gives b, a, and sorting gives a, b.
                var splitTagNames = asset.TagsString.Split(',');

                var tagNameList = new List<string>();

                foreach (var tagName in splitTagNames)
                {
                    if (!string.IsNullOrEmpty(tagName))
                    {
                        var trimmedTagName = tagName.Trim();

                        if (!string.IsNullOrEmpty(trimmedTagName))
                        {
                            tagNameList.Add(trimmedTagName);
                        }
                    }
                }

                // Deferred query, run when AddRange enumerates it. The package's existing tags are
                // replaced, not merged.
                IEnumerable<CvTag> tagList = tagNameList.Distinct()
                    .OrderBy(tagName => tagName)
                    .Select(tagName => new CvTag { Name = tagName });

                clkPkg.Tags.Clear();
                clkPkg.Tags.AddRange(tagList);
            }
        }

        /// <summary>
        /// Normalises the comma list the same way UpdatePackageDetails does, then replaces the
        /// video's tags in the local database.
        /// </summary>
        private void updateTags(int videoId, string tagsStringValue)
        {
            if (string.IsNullOrEmpty(tagsStringValue))
            {
                return;
            }

            var splitTags = tagsStringValue.Split(',');

            var tags = new List<string>();

            foreach (var tag in splitTags)
            {
                var trimmedTag = tag.Trim();

                if (!string.IsNullOrEmpty(trimmedTag))
                {
                    tags.Add(trimmedTag);
                }
            }

            // With nothing left after trimming, the database is not touched and the existing tags
            // stay.
            if (tags.Count == 0)
            {
                return;
            }

            IEnumerable<CvTag> tagList = tags.Distinct()
                .OrderBy(tag => tag).Select(tag => new CvTag() { Name = tag });

            try
            {
                CvdbWriter dbWriter = new CvdbWriter(ManagerPersistentData.DatabasePath);
                // ToList materialises the deferred query before the writer receives it. Writer
                // failures are logged and not rethrown.
                dbWriter.UpdateRecordTagDetails(videoId, tagList.ToList());
            }
            catch (Exception ex)
            {
                MsUtilLog.RecordMessage(ex, "Failed to update video tags.", "{3C5BD6C9-8CAB-436D-9180-E759B9A45A3F}");
            }
        }
		#endregion

		/// <summary>
		/// Captures Id, Progress and ContentLength at the moment of the call. It runs on whichever
		/// thread changed the progress.
		/// </summary>
		private void fireProgressEvent()
		{
			DownloadItemProgressChangedEventArgs args = new DownloadItemProgressChangedEventArgs(Id, Progress);
			args.ContentLength = ContentLength;
			OnProgressChanged(args);
		}

        /// <summary>
        /// Checks, in order, that the file exists, that it is not empty, and that its package
        /// header yields a title. Each failed check throws, with a message naming the full path.
        /// The package is read with extractContent false.
        /// </summary>
        private void VerifyPackageFile(string filePath)
        {
            FileInfo fileInfo = new FileInfo(filePath);
            if (!fileInfo.Exists)
            {
                throw new FileNotFoundException(string.Format("Cannot find downloaded clk file: {0}", fileInfo.FullName));
            }

            if (fileInfo.Length <= 0)
            {
                throw new Exception(string.Format("Downloaded file size is 0: {0}", fileInfo.FullName));
            }

            using (ClkPackage pkg = new ClkPackage())
            {
                pkg.ReadClk(filePath, extractContent: false);

                if (string.IsNullOrEmpty(pkg.Title))
                {
                    MsUtilLog.RecordMessage(null, "Failed to load video content.", "{83E2BE95-897A-4b2c-9092-2C8FE8653B61}");
                    throw new Exception(string.Format("Downloaded file is corrupted: {0}", fileInfo.FullName));
                }
            }
        }

        /// <summary>
        /// Returns without saving anything when no AssetInfo can be built. Otherwise it saves the
        /// asset record first and then the shared folder record for the same asset.
        /// </summary>
        private void SaveMediaStoreAssetInfo(DetailedAsset asset, string destDirPath)
        {
            AssetInfo info = GetAssetInfo(asset, destDirPath);
            if (info == null)
            {
                return;
            }

            // First, save cvc asset xml.
            IMediaStoreAssetManager assetManager = BasicServiceProvider.BasicService.GetService<IMediaStoreAssetManager>();
            assetManager.SaveAssetInfo(info);

            // Second, save shared folder xml.
            AssetSharedInfo sharedInfo = info.SharedInfo.LastOrDefault();
            IMediaStoreSharedManager sharedManager = BasicServiceProvider.BasicService.GetService<IMediaStoreSharedManager>();
            sharedManager.SaveSharedInfo(sharedInfo, info);
        }

        /// <summary>
        /// An AssetGuid that cannot be parsed is caught and leaves id at its default value, which
        /// makes the method return null. The modification time comes from the asset's DateCreated.
        /// </summary>
        private AssetInfo GetAssetInfo(DetailedAsset asset, string destDirPath)
        {
            int cvcId = asset.CvcVideoId;
            Guid id = new Guid();
            try
            {
                id = new Guid(asset.AssetGuid);
            }
            catch
            {
            }
            if (id == new Guid())
            {
                return null;
            }
            string itemCode = asset.ItemCode;
            string title = asset.Title;
            DateTime modTime = asset.DateCreated;
            AssetSharedInfo sharedInfo = GetSharedInfo(destDirPath);
            AssetInfo assetInfo = new AssetInfo
            {
                CvcId = cvcId,
                Id = id,
                ItemCode = itemCode,
                ModificationTime = modTime,
                Title = title,
            };
            // The shared info for destDirPath is the only element added here, which
            // SaveMediaStoreAssetInfo later reads back with LastOrDefault.
            assetInfo.SharedInfo.Add(sharedInfo);
            return assetInfo;
        }

        /// <summary>
        /// Uses the last segment of the destination directory path as the shared entry's Id.
        /// CreationTime is the local clock at this call, not the folder's own timestamp.
        /// </summary>
        private AssetSharedInfo GetSharedInfo(string destDirPath)
        {
            DirectoryInfo directoryInfo = new DirectoryInfo(destDirPath);
            string id = directoryInfo.Name;
            DateTime creationTime = DateTime.Now;
            AssetSharedInfo sharedInfo = new AssetSharedInfo
            {
                CreationTime = creationTime,
                Id = id,
            };
            return sharedInfo;
        }

        #region IDisplayer interface implementation

        double IDisplayer.Progress
        {
            get
            {
                return Progress;
            }
            set
            {
                // Raises ProgressChanged only when the value actually changes, so the importer can
                // set the same value repeatedly without sending duplicate events.
                if (Progress != value)
                {
                    Progress = value;
                    fireProgressEvent();
                }
            }
        }

        private string displayMsg;
        string IDisplayer.Message
        {
            get
            {
                return displayMsg;
            }
            set
            {
                // The message is only stored. Unlike Progress, setting it raises no event.
                if (displayMsg != value) 
                {
                    displayMsg = value;
                }
            }
        }

        /// <summary>
        /// Stored for the importer through the interface. Nothing in this class reads it.
        /// </summary>
        int IDisplayer.Status
        {
            get;
            set;
        }

        #endregion
	}
}

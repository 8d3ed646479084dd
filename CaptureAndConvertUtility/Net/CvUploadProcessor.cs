/*
 * Uploads one local file with an HTTP PUT to a URL issued by a web service, and reports progress
 * and results over a named pipe. Start runs the chain: GetUploadInfo ensures a checksum, chooses
 * credentials and asks the service for a PutInfo; InitializeUploader builds an Uploader from it;
 * Start then blocks until the upload ends. Uploader events pass through SendEventArgsToPipe or
 * SendMessageToPipe as binary-serialized CvUploadMessage objects. On completion the upload is
 * confirmed to the service and recorded through FileSyncManager, reusing the checksum that
 * GetUploadInfo stored in strFileChecksum. Stop must run before the uploader is released so its
 * handlers are detached.
 */
using System;
using System.IO;
using System.ComponentModel.Design;
using System.Runtime.Serialization.Formatters.Binary;
using System.Web.Services.Protocols;
using ElvaRia;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.IPC;
using ElvaRia.Upload.Components.Controller.Database;
using ElvaRia.Upload.Components.Net;
using ElvaRia.Upload.Components.au.com.elvaria.home;
using FenviNor;
using FenviNor.Log;

namespace CaptureAndConvertUtility.Net
{
    /// <summary>
    /// Because the attribute's error flag is true, any code that references this class fails to
    /// compile.
    /// </summary>
    [Obsolete("Use AzureUploadProcessor instead.", true)]
    internal class CvUploadProcessor : CvProcessor, IServiceProvider
    {
        /// <summary>
        /// Delegates lookups to the private ServiceContainer and returns null if that container is
        /// null.
        /// </summary>
        object IServiceProvider.GetService(Type serviceType)
        {
            if (services != null)
                return services.GetService(serviceType);
            return null;
        }

        #region Public Fields
        /// <summary>
        /// Null is stored as an empty string; anything else is made absolute against the current
        /// directory, so "clip.mp4" under C:\work becomes C:\work\clip.mp4, and an empty or invalid
        /// path makes Path.GetFullPath throw.
        /// </summary>
        public string SourceFilePath
        {
            get { return strSrcFilePath; }
            set
            {
                if (value == null)
                    {
                        strSrcFilePath = string.Empty;
                        return;
                    }

                strSrcFilePath = Path.GetFullPath(value);
            }
        }
        /// <summary>
        /// Null becomes empty and other values are trimmed; an empty checksum makes GetUploadInfo
        /// compute an MD5 of the source file.
        /// </summary>
        public string FileChecksum
        {
            get { return strFileChecksum; }
            set
            {
                if (value == null)
                    {
                        strFileChecksum = string.Empty;
                        return;
                    }

                strFileChecksum = value.Trim();
            }
        }
        /// <summary>
        /// An empty path turns off all pipe messages, because SendMessageToPipe checks its length
        /// first.
        /// </summary>
        public string NamedPipePath
        {
            get { return strNamedPipePath; }
            set
            {
                if (value == null)
                    {
                        strNamedPipePath = string.Empty;
                        return;
                    }

                strNamedPipePath = value.Trim();
            }
        }
        /// <summary>
        /// When both UserName and Password are non-null they override the stored user's credentials
        /// in both web service calls.
        /// </summary>
        public string UserName { get; set; }
        public string Password { get; set; }
        /// <summary>
        /// GetUploadInfo may swap Default for US on a local copy, but the confirm call and
        /// SaveDataSyncInfo pass this property unchanged.
        /// </summary>
        public DataLocations DataLocation { get; set; }
        #endregion        

        #region Private Fields

        private ServiceContainer services;
        private string strSrcFilePath;
        private string strFileChecksum;
        private string strNamedPipePath;
        /// <summary>
        /// Last progress value sent to the pipe, so the same value is not sent twice in a row.
        /// </summary>
        private double? intUploadProgress;

        #region Web Service User
        /// <summary>
        /// Supplies the fallback credentials and the proxy for both web service calls and for the
        /// uploader.
        /// </summary>
        private CvHomeUser user;
        #endregion

        #region ElvaRia Package Files
        /// <summary>
        /// Stays null until InitializeUploader gets a non-empty URL; DisposeUploader sets it back
        /// to null.
        /// </summary>
        private Uploader uploader;
        #endregion 

        #endregion
        #region Public Method
        public CvUploadProcessor() : base()
        {
            services = new ServiceContainer();
            strSrcFilePath = string.Empty;

            user = new CvHomeUser();
            uploader = null;
        }
        ~CvUploadProcessor()
        {
            this.Dispose(false);
        }
        /// <summary>
        /// The cleanup runs only while Disposed is false; base.Dispose is called in every case.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (this.Disposed == false)
            {
                this.DisposeUploader();

                if (user != null)
                {
                    user.Dispose();
                }

                this.strSrcFilePath = null;
            }

            base.Dispose(disposing);
        }
        /// <summary>
        /// Stop runs first so the upload halts and the handlers are removed before Dispose; the
        /// finally block clears the field even when either call throws, so later Stop or
        /// WaitForFinish calls skip it.
        /// </summary>
        private void DisposeUploader()
        {
            try
            {
                this.Stop();

                if (uploader != null)
                {
                    uploader.Dispose();
                }
            }
            catch (System.Threading.ThreadAbortException ex)
            {
                // A thread abort is rethrown, not logged, so it is not swallowed by the general
                // catch; every method below uses the same pattern.
                throw ex;
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{C6365F51-53B9-420f-95D0-E85CA5F4BCBB}");
            }
            finally
            {
                uploader = null;
            }
        }

        /// <summary>
        /// Start upload file
        /// </summary>
        public override void Start(object parameter)
        {
            // Every failure, including a missing source file or a web service fault, is logged
            // here and not rethrown, so the caller gets a normal return either way; the parameter
            // is not used.
            try
            {
                PutInfo uploadInfo = this.GetUploadInfo();
                this.InitializeUploader(uploadInfo);

                // This check covers the case where InitializeUploader created no uploader, for
                // example when the service returned no upload info.
                if (uploader != null)
                {
                    uploader.StartUploadFile(this.strSrcFilePath, uploadInfo.Url);
                    // Blocks until the upload ends, so Start returns only after the event handlers
                    // have run.
                    uploader.WaitForUploadFinish();
                }
            }
            catch (System.Threading.ThreadAbortException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{47DF5848-F418-447f-8067-9D989AF84910}");
            }
        }


        /// <summary>
        /// Stop file uploading
        /// </summary>
        public override void Stop()
        {
            // Stop halts the transfer and waits for it to end before detaching handlers; a new
            // delegate can remove a handler because delegates are equal when their target and
            // method match.
            try
            {
                if (uploader != null)
                {
                    //Suspend
                    uploader.StopUploadFile();
                    uploader.WaitForUploadFinish();

                    //Remove all event handlers
                    uploader.MessageReceived -= new EventHandler(Uploader_MessageReceived);
                    uploader.UploadAborted -= new EventHandler(Uploader_UploadAborted);
                    uploader.UploadFinished -= new EventHandler(Uploader_UploadFinished);
                }
            }
            catch (System.Threading.ThreadAbortException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{A83FAB41-73BC-4e7f-8EFC-833B1D8CA464}");
            }
        }


        /// <summary>
        /// Abort current processing
        /// </summary>
        public override void Abort()
        {
            // Aborting is the same as stopping; no separate cancellation is done.
            this.Stop();
        }

        /// <summary>
        /// Does nothing when no uploader exists.
        /// </summary>
        public override void WaitForFinish()
        {
            if (uploader != null)
            {
                uploader.WaitForUploadFinish();
            }
        }


        /// <summary>
        /// Get upload information.
        /// </summary>
        private PutInfo GetUploadInfo()
        {
            // The checksum is computed once and kept in the field, so the confirm call and the
            // local save send the same value.
            if (string.IsNullOrEmpty(strFileChecksum))
            {
                using (CvCalculator cvCalculator = new CvCalculator())
                    {
                        strFileChecksum = cvCalculator.MD5CalcFile(strSrcFilePath);
                    }
            }

            using (CvHomeAdmin ws = new CvHomeAdmin())
            {
                // The user's proxy is copied only if it is set; otherwise the client's default
                // proxy stays.
                if (user != null && user.Proxy != null)
                {
                    ws.Proxy = user.Proxy;
                }

                // A five-minute timeout for the web service call.
                ws.Timeout = CacConstants.HOME_WEB_SERVICE_TIMEOUT;

                string strUserName = string.Empty;
                string strPassword = string.Empty;
                string strFileSum = this.strFileChecksum;
                DataLocations dataLocation = this.DataLocation;
                // FileInfo.Length throws if the file does not exist; Start's catch logs that
                // exception.
                FileInfo fileInfo = new FileInfo(this.strSrcFilePath);
                Int64 iUploadFileSize = fileInfo.Length;

                // Explicit credentials are used only when both are set, or when there is no stored
                // user; for example UserName "a" with a null Password falls back to the stored
                // user's pair. Only the user name is logged.
                if ((UserName != null && Password != null) || user == null)
                {
                    LoggerManager<CvLogger>.RecordMessage(null
                        , string.Format("New: {0}", UserName)
                        , "{A7AC1AEA-3910-4D42-B46A-8848E78546CF}");

                    strUserName = UserName;
                    strPassword = Password;
                }
                else
                {
                    strUserName = user.UserName;
                    strPassword = user.Password;
                }

                // Lowercasing means ".WMV" also counts as .wmv. A .wmv file keeps Default; any
                // other file with Default is sent as US, and explicit locations are never changed.
                string strExtName = Path.GetExtension(this.strSrcFilePath).ToLower();
                if (strExtName != ".wmv")
                {
                    if (dataLocation == DataLocations.Default)
                    {
                        dataLocation = DataLocations.US;
                    }
                }

                // The returned PutInfo supplies the Url and Headers that InitializeUploader and
                // Start use.
                PutInfo uploadInfo = ws.SyncLybraryServerVideoUploadLocationV2InThread(strUserName, strPassword, strFileSum, dataLocation, iUploadFileSize);

                return uploadInfo;
            }
        }


        /// <summary>
        /// Initialize uploader.
        /// </summary>
        private void InitializeUploader(PutInfo uploadInfo)
        {
            // If the info, its headers or its URL is null, nothing happens here and the current
            // uploader is left as it is.
            if (uploadInfo != null
                && uploadInfo.Headers != null
                && uploadInfo.Url != null)
            {
                //Stop current uploader
                this.Stop();


                // An empty URL is reported to the pipe and logged as a possibly finished upload,
                // and no new uploader is created.
                if (uploadInfo.Url.Length <= 0)
                {
                    this.SendEventArgsToPipe(new CvEventArgs
                    {
                        Message = "Cannot get file upload url. File may have been uploaded."
                    });


                    LoggerManager<CvLogger>.RecordMessage(null
                      , "Cannot get file upload url. File may have been uploaded."
                      , "{FC001862-2B90-4cf3-B16A-71B36F8B7E67}");

                    return;
                }


                //Create new uploader

                uploader = new Uploader();

                //Register events
                uploader.MessageReceived += new EventHandler(Uploader_MessageReceived);
                // Stop removes these same three handlers, so the two lists must stay in step.
                uploader.UploadAborted += new EventHandler(Uploader_UploadAborted);
                uploader.UploadFinished += new EventHandler(Uploader_UploadFinished);

                //Set http header
                foreach (Header header in uploadInfo.Headers)
                {
                    try
                    {
                        // Each header is added on its own, so one that the collection rejects is
                        // logged and the rest are still added.
                        uploader.Headers.Add(header.Key, header.Value);
                    }
                    catch (System.Threading.ThreadAbortException ex)
                    {
                        throw ex;
                    }
                    catch (Exception ex)
                    {
                        LoggerManager<CvLogger>.RecordMessage(ex, null, "{27F98D08-A8D7-4ffc-8659-9244B4723563}");
                    }
                }

                //Set web proxy
                uploader.Proxy = user.Proxy;

                //Set uploading method, only support PUT
                uploader.UploadMethodName = "PUT";
                // These transfer settings are fixed for every upload and are not taken from
                // PutInfo.
                uploader.AllowWriteStreamBuffering = true;
                uploader.SendChunked = false;
                uploader.WebRequestKeepAlive = true;
            }
        }


        /// <summary>
        /// Send Upload message to Named Pipe
        /// </summary>
        private void SendMessageToPipe(CvUploadMessage hdlUploadMsg)
        {
            // Both the stream and the pipe client are released in finally whether or not the write
            // succeeds; failures are logged, not rethrown, so the event handlers that call this
            // keep running.
            MemoryStream ms = null;
            NamedPipeClient nameClient = null;

            try
            {
                // With no pipe path the message is dropped without being serialized.
                if (strNamedPipePath != null && strNamedPipePath.Length > 0)
                {
                    ms = this.SerializeDataToStream(hdlUploadMsg);
                    if (ms != null)
                    {
                        nameClient = new NamedPipeClient(strNamedPipePath);
                        // Writing starts at offset 0 from SeekOrigin.Begin because the serialized
                        // stream's position is at its end after Serialize.
                        nameClient.BeginWrite(ms, 0, SeekOrigin.Begin);
                        nameClient.EndWrite();
                    }
                }
            }
            catch (System.Threading.ThreadAbortException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{20DBB638-570B-4f4c-BD04-E4AD7787D63D}");
            }
            finally
            {
                if (nameClient != null)
                    nameClient.Dispose();

                if (ms != null)
                    ms.Close();
            }
        }


        /// <summary>
        /// Serialize object to MemoryStream
        /// </summary>
        private MemoryStream SerializeDataToStream(object lpHdlObj)
        {
            // The serialized flag lets finally close the stream only on failure; on success the
            // open stream goes to the caller, which must close it.
            bool serialized = false;
            BinaryFormatter serializer = null;
            MemoryStream ms = null;

            try
            {
                serializer = new BinaryFormatter();
                ms = new MemoryStream();
                // BinaryFormatter needs every object in the graph to be serializable; otherwise
                // the exception is logged and null is returned.
                serializer.Serialize(ms, lpHdlObj);
                serialized = true;

                return ms;
            }
            catch (System.Threading.ThreadAbortException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{31FBAF24-D460-41de-B594-B30C108F4C10}");
                return null;
            }
            finally
            {
                if (serialized == false)
                {
                    if (ms != null)
                    {
                        ms.Close();
                    }
                }
            }
        }
        #endregion

        #region Uploader Event Handlers
        void Uploader_MessageReceived(object sender, EventArgs e)
        {
            try
            {
                // Lifted comparison of nullable doubles: a new value such as 42.5 after 40.0 sends
                // a progress message, while a repeated 42.5 or a null progress forwards the event
                // arguments instead.
                if (uploader.Progress.HasValue
                    && uploader.Progress != intUploadProgress)
                {
                    this.intUploadProgress = uploader.Progress;
                    CvUploadMessage uploadMsg = new CvUploadMessage();
                    uploadMsg.Progress = intUploadProgress.Value;

                    this.SendMessageToPipe(uploadMsg);
                }
                else
                {
                    this.SendEventArgsToPipe(e);
                }
            }
            catch (System.Threading.ThreadAbortException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{BF30A2CD-C318-4c60-A6CC-5CF053F1A951}");
            }
        }
        /// <summary>
        /// The event arguments are forwarded first, then the thread that raised the event is
        /// blocked for five seconds.
        /// </summary>
        void Uploader_UploadAborted(object sender, EventArgs e)
        {
            try
            {
                this.SendEventArgsToPipe(e);

                System.Threading.Thread.Sleep(5 * 1000);
            }
            catch (System.Threading.ThreadAbortException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{12FE40D9-2D8D-4b6b-A172-DFB4C9CA2114}");
            }
        }
        /// <summary>
        /// The upload is confirmed before anything is forwarded, so if the confirm call throws, the
        /// exception is logged and no completion message reaches the pipe.
        /// </summary>
        void Uploader_UploadFinished(object sender, EventArgs e)
        {
            try
            {
                this.UpdateFileOnlineStatus();

                // Only serializable arguments can go into the message tag, so any other arguments
                // are replaced by a generic completion message.
                if (e != null && e is System.Runtime.Serialization.ISerializable)
                {
                    this.SendEventArgsToPipe(e);
                }
                else
                {
                    this.SendEventArgsToPipe(new CvEventArgs
                    {
                        Message = "Upload completed."
                    });
                }
            }
            catch (System.Threading.ThreadAbortException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{D8046C10-B6C9-4fee-9ED8-635C758615D2}");
            }
        }
        #endregion

        #region Other Private Methods
        /// <summary>
        /// Send EventArgs to NamedPipe
        /// </summary>
        /// <param name="e"></param>
        private void SendEventArgsToPipe(EventArgs e)
        {
            // Null arguments and arguments that are neither CvEventArgs nor ISerializable are
            // dropped without a message.
            try
            {
                if (e == null)
                {
                    return;
                }

                System.Runtime.Serialization.ISerializable cvi = null;

                // A CvEventArgs that carries an exception sends the exception itself; otherwise
                // the CvEventArgs object is sent, since it can be used as ISerializable.
                if (e is CvEventArgs)
                {
                    CvEventArgs cvi_tmp = (CvEventArgs)e;
                    if (cvi_tmp.Exception != null && cvi_tmp.Exception != null)
                    {
                        cvi = cvi_tmp.Exception;
                    }
                    else
                    {
                        cvi = cvi_tmp;
                    }
                }
                else if (e is System.Runtime.Serialization.ISerializable)
                {
                    cvi = (System.Runtime.Serialization.ISerializable)e;
                }

                if (cvi != null)
                {
                    CvUploadMessage uploadMsg = new CvUploadMessage();
                    uploadMsg.Tag = cvi;

                    this.SendMessageToPipe(uploadMsg);
                }
            }
            catch (System.Threading.ThreadAbortException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{4579A224-8246-4a42-B004-EE82FC4356E1}");
            }
        }


        /// <summary>
        /// Update file online status using web service.
        /// </summary>
        private void UpdateFileOnlineStatus()
        {
            // Uses the same proxy, timeout and credential rules as GetUploadInfo, and writes the
            // same log tag.
            using (CvHomeAdmin ws = new CvHomeAdmin())
            {
                if (user != null && user.Proxy != null)
                {
                    ws.Proxy = user.Proxy;
                }

                // Same five-minute timeout as the upload location request.
                ws.Timeout = CacConstants.HOME_WEB_SERVICE_TIMEOUT;

                string strUserName = string.Empty;
                string strPassword = string.Empty;
                string strFileSum = this.strFileChecksum;
                DataLocations dataLocation = this.DataLocation;

                if ((UserName != null && Password != null) || user == null)
                {
                    LoggerManager<CvLogger>.RecordMessage(null
                        , string.Format("New: {0}", UserName)
                        , "{A7AC1AEA-3910-4D42-B46A-8848E78546CF}");

                    strUserName = UserName;
                    strPassword = Password;
                }
                else
                {
                    strUserName = user.UserName;
                    strPassword = user.Password;
                }

                // The checksum is the one GetUploadInfo stored or computed, which links this
                // confirmation to the earlier location request.
                ws.SyncLybraryServerVideoUploadConfirmInThread(strUserName, strPassword, strFileSum, dataLocation);
            }

            // The local record is saved only after the confirm call returns without an exception.
            this.SaveDataSyncInfo();
        }


        /// <summary>
        /// Save data sync info to the local XML database
        /// </summary>
        private void SaveDataSyncInfo()
        {
            // These locals hide the fields with the same names but hold the same values.
            string strFileChecksum = this.strFileChecksum;
            DataLocations dataLocation = this.DataLocation;

            FileSyncManager fileSync = this.GetService<FileSyncManager>();
            // If GetService returns null this line throws a NullReferenceException, which
            // Uploader_UploadFinished catches and logs.
            fileSync.SaveDataSyncInfoToXml(strFileChecksum, dataLocation);
        }
        #endregion
    }

}

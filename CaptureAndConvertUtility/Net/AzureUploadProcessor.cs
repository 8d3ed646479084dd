/*
 * Uploads one file through AzureDataUploader and reports the outcome through a named pipe. The
 * constructor fills a private ServiceContainer with a calculator, a user, an optional web proxy,
 * an admin client, a progress displayer and a FileSyncManager. This class passes itself as the
 * IServiceProvider to FileSyncManager and to the uploader, so they can resolve those services.
 * Start applies any supplied credentials and runs the upload. The uploader's events forward errors
 * and results to the pipe, and when the upload finishes the file's sync info is saved.
 */
using System;
using System.ComponentModel.Design;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Controller;
using ElvaRia.Upload.Components.Net;
using System.Runtime.Serialization;
using System.IO.Pipes;
using ElvaRia.Upload.Components.Controller.Database;
using System.Net;
using FenviNor;
using FenviNor.Log;
using System.Windows.Forms;

namespace CaptureAndConvertUtility.Net
{
    internal class AzureUploadProcessor : CvProcessor, IServiceProvider
    {
        private ServiceContainer services;
        /// <summary>
        /// The progress displayer is given this same object, so its progress messages and the event
        /// arguments sent here travel over one pipe. NamedPipePath reads and writes that pipe's
        /// path.
        /// </summary>
        private IpcUtil ipcMgr;

        public override void Start(object parameter)
        {
            try
            {
                // The supplied credentials replace those on the registered user only when both are
                // non-empty. Otherwise the user keeps whatever the CvHomeUser constructor set.
                if (!string.IsNullOrEmpty(this.UserName) && !string.IsNullOrEmpty(this.Password))
                {
                    var user = this.GetService<CvHomeUser>();
                    user.UserName = this.UserName;
                    user.Password = this.Password;
                }

                PutFileToAzure(this.FileChecksum, this.SourceFilePath, this.DataLocation);
            }
            catch (Exception ex)
            {
                // The failure is sent to the pipe as a CvEventArgs carrying the exception before
                // it is rethrown. This way the other end of the pipe learns of it as well as the
                // caller.
                var progressArgs = new CvEventArgs() { Exception = ex };
                this.ipcMgr.SendEventArgsToPipe(progressArgs);
                throw ex;
            }
        }

        public override void Stop()
        {
        }

        public override void Abort()
        {
        }

        public override void WaitForFinish()
        {
        }

        public object GetService(Type serviceType)
        {
            if (services == null) return null;
            return services.GetService(serviceType);
        }

        public string SourceFilePath { get; set; }
        public string FileChecksum { get; set; }

        public string NamedPipePath { get { return this.ipcMgr.NamedPipePath; } set { this.ipcMgr.NamedPipePath = value; } }
        public string UserName { get; set; }
        public string Password { get; set; }
        public DataLocations DataLocation { get; set; }


        public AzureUploadProcessor()
        {
            services = new ServiceContainer();
            ipcMgr = new IpcUtil();

            var cvCalculator = new CvCalculator();
            services.AddService(typeof(CvCalculator), cvCalculator);

            var user = new CvHomeUser();
            services.AddService(typeof(CvHomeUser), user);

            // The proxy is registered only when the user has one. When it is not registered,
            // GetService(typeof(IWebProxy)) returns null.
            if (user.Proxy != null) services.AddService(typeof(IWebProxy), user.Proxy);

            var admin = new CvHomeAdmin();
            admin.Timeout = CacConstants.HOME_WEB_SERVICE_TIMEOUT;
            services.AddService(typeof(CvHomeAdmin), admin);
            
            var displayer = new AzureUploadDisplayer() { IpcManager = ipcMgr };
            services.AddService(typeof(IProgressDisplayer), displayer);

            FileSyncManager fileSyncMgr = new FileSyncManager(this);
            services.AddService(typeof(FileSyncManager), fileSyncMgr);
        }

        ~AzureUploadProcessor()
        {
            // Clean up if the user did not close the object
            this.Dispose(false);
        }

        protected override void Dispose(bool disposing)
        {
            if (!this.Disposed)
            {
                if (disposing)
                {
                    if (this.services != null)
                        this.services.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        private void PutFileToAzure(string checksum, String filePath, DataLocations location)
        {
            // The uploader takes this processor as its provider and is disposed when Run returns.
            // The handlers attached below fire only while Run is executing.
            using (var uploader = new AzureDataUploader(this))
            {
                uploader.ProcedureStarted += new EventHandler(uploader_ProcedureStarted);
                uploader.ProcedureAborted += new EventHandler(uploader_ProcedureAborted);
                uploader.ProcedureFinished += new EventHandler(uploader_ProcedureFinished);

                uploader.Run(checksum, filePath, location);
            }
        }

        void uploader_ProcedureStarted(object sender, EventArgs e)
        {
        }

        void uploader_ProcedureAborted(object sender, EventArgs e)
        {
            try
            {
                //update the pipe status
                this.ipcMgr.SendEventArgsToPipe(e);

                //record log
                var cvArgs = e as CvEventArgs;
                // Only CvEventArgs carry an exception and a message to log. Other event arguments
                // are still forwarded to the pipe above.
                if (cvArgs != null)
                    LoggerManager<CvLogger>.RecordMessage(cvArgs.Exception, cvArgs.Message, "{C4A0B612-D256-436A-AABC-0D3B54C88E64}");
            }
            catch (System.Threading.ThreadAbortException ex) { throw ex; }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{60CF190C-E840-4C9A-A173-56D313EE9A72}");
            }
        }

        void uploader_ProcedureFinished(object sender, EventArgs e)
        {
            try
            {
                // Sync info is saved before the result is reported. If saving throws, the
                // reporting is skipped and the catch below logs the error.
                UpdateFileOnlineStatus();

                // When the arguments are null or not serializable, nothing is sent across the
                // pipe. Instead, a completion message is set on the displayer, which shares the
                // pipe.
                if (e == null || !(e is ISerializable))
                {
                    var progressDisplayer = this.GetService<IProgressDisplayer>();
                    progressDisplayer.Message = "Upload completed.";
                }
                else
                {
                    this.ipcMgr.SendEventArgsToPipe(e);
                }

            }
            catch (System.Threading.ThreadAbortException ex) { throw ex; }
            catch (Exception ex)
            {
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{D8046C10-B6C9-4fee-9ED8-635C758615D2}");
            }
        }

        private void UpdateFileOnlineStatus()
        {
            var fileSyncMgr = this.GetService<FileSyncManager>();

            var checksum = this.FileChecksum;
            var location = this.DataLocation;
            // Passes the checksum and data location that this processor was given to
            // FileSyncManager.
            fileSyncMgr.SaveDataSyncInfoToXml(checksum, location);
        }
    }
}

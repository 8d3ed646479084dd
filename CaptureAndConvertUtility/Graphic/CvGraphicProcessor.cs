/*
 * Runs one image conversion chosen by name. The caller sets the source path, the destination path
 * and the method name, then calls Start, which checks them, removes any old destination file and
 * invokes the matching public method of CvImageConverter through reflection. The converter and a
 * temp-file controller live in a private ServiceContainer that this class exposes through
 * IServiceProvider. Failures are logged, not thrown.
 */
using System;
using CaptureAndConvert;
using System.IO;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Net;
using ElvaRia.Upload.Components.Conversion;
using FenviNor;
using FenviNor.Log;
using System.ComponentModel.Design;
using System.Reflection;
using System.Windows.Forms;
using ElvaRia.Upload.Components.Controller;
using System.Net.Sockets;

namespace CaptureAndConvertUtility.Graphic
{
    internal class CvGraphicProcessor : CvProcessor, IServiceProvider
    {
        private ServiceContainer services;

        public object GetService(Type serviceType)
        {
            if (services != null) return services.GetService(serviceType);
            return null;
        }

        string  strSrcFilePath;
        public string SourceFilePath
        {
            get { return strSrcFilePath; }
            set { this.strSrcFilePath = value; }
        }

        string  strDesFilePath;
        public string DestinationImageFilePath
        {
            get { return strDesFilePath; }
            set { this.strDesFilePath = value; }
        }

        string strMethodName;
        public string MethodName
        {
            get { return strMethodName; }
            set { this.strMethodName = value; }
        }

        internal CvGraphicProcessor()
        {
            this.strSrcFilePath = string.Empty;
            this.strDesFilePath = string.Empty;
            this.strMethodName = string.Empty;
            this.services = new ServiceContainer(null);
            // Each processor gets its own folder named by a new GUID. The path is under the same
            // relative path that CvFileController.ClearTempData appends to the system temp folder,
            // and that method deletes files there older than two hours.
            CvTempFileController cvTempFileController = new CvTempFileController("ElvaRia\\ElvaRia Online\\Upload Service\\" + Guid.NewGuid().ToString());
            this.services.AddService(typeof(CvTempFileController), cvTempFileController);
            // The converter receives this processor as its IServiceProvider, which lets it look up
            // the temp-file controller registered just above.
            CvImageConverter imageConverter = new CvImageConverter(this);
            this.services.AddService(typeof(CvImageConverter), imageConverter);
        }

        ~CvGraphicProcessor()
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
                    try
                    {
                        // Disposing the container also disposes the registered services that
                        // implement IDisposable. Any error is ignored so that base.Dispose still
                        // runs.
                        this.services.Dispose();
                    }
                    catch { }
                }
            }

            base.Dispose(disposing);
        }

        public override void Start(object parameter)
        {
            object[] objParameters = null;
            MethodInfo info = null;

            try
            {
                //To ensure the parameters have been set correctly
                if (this.strMethodName == null || this.strMethodName.Length == 0) { throw new Exception("No method name is provided"); }
                if (this.strSrcFilePath == null || this.strSrcFilePath.Length == 0) { throw new Exception("No source file is provided."); }
                if (File.Exists(this.strSrcFilePath) == false) { throw new FileNotFoundException(string.Format("Cannot find source file. File: {0}", this.strSrcFilePath)); }
                if (this.strDesFilePath == null || this.strDesFilePath.Length == 0) { throw new Exception("No destination file is provided."); }
                // Any existing destination file is deleted first, with its read-only flag cleared.
                // DeleteFileIfExists logs failures rather than throwing them.
                CvFileController.DeleteFileIfExists(this.strDesFilePath);

                //To prepare the input parameters
                objParameters = new object[] { this.strSrcFilePath, this.strDesFilePath };

                //To get the method that need to perform
                info = (typeof(CvImageConverter)).GetMethod(this.strMethodName);

                //To convert image...
                CvImageConverter cvConverter = this.GetService<CvImageConverter>();
                // The named method must be a public instance method of CvImageConverter that takes
                // the source and destination paths as its two arguments. If no public method has
                // that name, info is null and this call throws, and the catch below logs it.
                info.Invoke(cvConverter, objParameters);
            }
            catch (Exception ex)
            {
                // Every error ends here, including the validation errors above, and is only
                // logged, so callers of Start see no exception.
                LoggerManager<CvLogger>.RecordMessage(ex, null, "{85131109-58C0-44ab-B0B1-FFB1E2E9CC5A}");
            }
        }

        public override void Stop()
        {
        }

        public override void Abort()
        {
            this.Stop();
        }

        public override void WaitForFinish()
        {
        }
    }
}

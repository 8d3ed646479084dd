using System.ComponentModel;
using ElvaRia.Upload.Accelerate.DataContracts;

namespace ElvaRia.Upload.Accelerate
{
    /// <summary>
    /// Converts the files a sync run found; the host supplies it as a service and disposes it.
    /// </summary>
    public interface IFileConverter
    {
    }

    /// <summary>
    /// Uploads the converted files; the host supplies it as a service and disposes it.
    /// </summary>
    public interface IFileUploader
    {
    }

    /// <summary>
    /// The simple settings of the accelerate client: null until set.
    /// </summary>
    public class SimpleSetting : ProgressBase
    {
        private bool? isSimpleSettingsEnabled;
        public bool? IsSimpleSettingsEnabled { get { return this.isSimpleSettingsEnabled; } set { SetValue(ref this.isSimpleSettingsEnabled, value, "IsSimpleSettingsEnabled"); } }

        private bool? isVideoUploadEnabled;
        public bool? IsVideoUploadEnabled { get { return this.isVideoUploadEnabled; } set { SetValue(ref this.isVideoUploadEnabled, value, "IsVideoUploadEnabled"); } }
    }

    /// <summary>
    /// The message shown on the splash screen while the client starts.
    /// </summary>
    public class SplashContent : ProgressBase
    {
        private string message;
        public string Message { get { return this.message; } set { SetValue(ref this.message, value, "Message"); } }
    }
}

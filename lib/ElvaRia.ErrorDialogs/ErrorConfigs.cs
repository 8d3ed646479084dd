using System.Configuration;

namespace ElvaRia.ErrorDialogs
{
    /// <summary>
    /// What an error dialog offers for one area of errors: the knowledge base address that the
    /// error's number is appended to.
    /// </summary>
    public class ErrorConfig
    {
        /// <summary>The error's number as the dialog shows it (e.g. "PB005").</summary>
        public string Code { get; set; }
        public string Title { get; set; }
        public string KnowledgeBaseURL { get; set; }
    }

    /// <summary>
    /// The error configurations by area. The knowledge base address comes from the appSetting
    /// "ActivationKnowledgeBaseURL" of the running program's configuration, else this machine's web server.
    /// </summary>
    public static class ErrorConfigs
    {
        /// <summary>The customer the knowledge base pages are opened for (its number is appended to the address).</summary>
        public static int CustomerId { get; set; }

        public static ErrorConfig ActivationErrorConfig
        {
            get { return Create("PB005", "Activation error", "Activation"); }
        }

        public static ErrorConfig GenericErrorConfig
        {
            get { return Create("PB001", "Unexpected error", "Generic"); }
        }

        public static ErrorConfig IOErrorConfig
        {
            get { return Create("PB002", "File access error", "IO"); }
        }

        public static ErrorConfig DVRPublisherTranscodingErrorConfig
        {
            get { return Create("PB003", "Video optimisation error", "DVRPublisherTranscoding"); }
        }

        public static ErrorConfig FrozenUploadQueueErrorConfig
        {
            get { return Create("PB004", "Upload queue stopped", "FrozenUploadQueue"); }
        }

        /// <summary>
        /// The knowledge base address of an area comes from the appSetting "{area}KnowledgeBaseURL",
        /// else this machine's web server.
        /// </summary>
        private static ErrorConfig Create(string code, string title, string area)
        {
            return new ErrorConfig
            {
                Code = code,
                Title = title,
                KnowledgeBaseURL = ConfigurationManager.AppSettings[area + "KnowledgeBaseURL"] ?? "http://localhost/knowledgebase/" + area.ToLowerInvariant() + "/"
            };
        }
    }
}

using System.Configuration;

namespace ElvaRia.ErrorDialogs
{
    /// <summary>
    /// What an error dialog offers for one area of errors: the knowledge base address that the
    /// error's number is appended to.
    /// </summary>
    public class ErrorConfig
    {
        public string KnowledgeBaseURL { get; set; }
    }

    /// <summary>
    /// The error configurations by area. The knowledge base address comes from the appSetting
    /// "ActivationKnowledgeBaseURL" of the running program's configuration, else this machine's web server.
    /// </summary>
    public static class ErrorConfigs
    {
        public static ErrorConfig ActivationErrorConfig
        {
            get
            {
                return new ErrorConfig
                {
                    KnowledgeBaseURL = ConfigurationManager.AppSettings["ActivationKnowledgeBaseURL"] ?? "http://localhost/knowledgebase/activation/"
                };
            }
        }
    }
}

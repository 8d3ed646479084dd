namespace ElvaRia.LocalCache.Manager.Resources
{
    /// <summary>
    /// The program's texts, from TextStrings.resx.
    /// </summary>
    internal static class TextStrings
    {
        private static System.Resources.ResourceManager resourceMan;

        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new System.Resources.ResourceManager("ElvaRia.LocalCache.Manager.Resources.TextStrings", typeof(TextStrings).Assembly);
                }
                return resourceMan;
            }
        }

        internal static string EmptyContentText { get { return ResourceManager.GetString("EmptyContentText"); } }

        internal static string DownloadSelectedVideosCommandText { get { return ResourceManager.GetString("DownloadSelectedVideosCommandText"); } }

        internal static string CancelAllDownloadCommandText { get { return ResourceManager.GetString("CancelAllDownloadCommandText"); } }
    }
}

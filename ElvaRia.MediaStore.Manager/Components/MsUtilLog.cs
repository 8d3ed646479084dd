using System;
using System.Diagnostics;
using System.IO;

namespace ElvaRia.MediaStore.Manager
{
    /// <summary>
    /// The Media Store Manager's log: one entry per message, with the caller's guid to find the
    /// place in the code, written to the trace and to a file beside the user's download list.
    /// </summary>
    public static class MsUtilLog
    {
        private static readonly object sync = new object();

        public static void RecordMessage(Exception ex, string message, string guid)
        {
            string entry = string.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}", DateTime.Now, guid, message);
            if (ex != null)
            {
                entry += Environment.NewLine + ex;
            }
            Trace.WriteLine(entry);
            try
            {
                string path = Path.Combine(Path.GetDirectoryName(MediaStoreUtilities.MediaStoreUserXmlFilePath), "MediaStoreManager.log");
                lock (sync)
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(path));
                    File.AppendAllText(path, entry + Environment.NewLine);
                }
            }
            catch (Exception)
            {
                // Logging never stops the caller.
            }
        }
    }
}

// Stand-in for WiX DTF (Microsoft.Deployment.WindowsInstaller.dll), the managed API that Windows Installer
// (msiexec) hands to a managed custom action. Only the members the custom actions call: the session's
// property table, its log, the CustomAction marker and the action results. The host (msiexec, or any
// program standing in for it) creates the Session with its properties and calls the action.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace Microsoft.Deployment.WindowsInstaller
{
    /// <summary>
    /// Result a custom action returns to the installer.
    /// </summary>
    public enum ActionResult
    {
        Success,
        Failure,
        NotExecuted
    }

    /// <summary>
    /// Marks a public static method taking a Session as a custom action the installer may call by its name.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class CustomActionAttribute : Attribute
    {
    }

    /// <summary>
    /// The running installation: its property table and its log.
    /// As in Windows Installer, property names are case-sensitive, a property that is not set reads
    /// as an empty string, and setting a property to null or an empty string removes it.
    /// </summary>
    public class Session
    {
        private readonly Dictionary<string, string> properties = new Dictionary<string, string>(StringComparer.Ordinal);
        private readonly string logFile;

        /// <summary>
        /// Creates a session whose log lines are appended to logFile (as msiexec /l*v does).
        /// </summary>
        public Session(string logFile)
        {
            this.logFile = logFile;
        }

        public string this[string property]
        {
            get
            {
                if (property == null) throw new ArgumentNullException("property");
                string value;
                return properties.TryGetValue(property, out value) ? value : string.Empty;
            }
            set
            {
                if (property == null) throw new ArgumentNullException("property");
                if (string.IsNullOrEmpty(value))
                {
                    properties.Remove(property);
                }
                else
                {
                    properties[property] = value;
                }
            }
        }

        public void Log(string msg)
        {
            string line = string.Format(CultureInfo.InvariantCulture, "MSI (s) ({0:HH:mm:ss:fff}): {1}{2}", DateTime.Now, msg, Environment.NewLine);
            lock (properties)
            {
                File.AppendAllText(logFile, line);
            }
        }

        public void Log(string format, params object[] args)
        {
            Log(string.Format(CultureInfo.InvariantCulture, format, args));
        }
    }
}

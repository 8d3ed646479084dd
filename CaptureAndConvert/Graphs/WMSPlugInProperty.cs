/*
 * Lifetime and logging helper for a plug-in property object. Dispose and Destroy both lead into
 * Dispose(bool), which logs its caller and marks the object disposed. HandleRecorderException logs
 * and then throws a RecorderException.
 */
using System;
using System.Diagnostics;
using System.Reflection;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public class WMSPlugInProperty
    {
        private bool isDisposed;

        public WMSPlugInProperty()
        {
            this.isDisposed = false;
        }

        protected virtual void Dispose(bool disposing)
        {
            // Frame 1 is the caller, so a call coming from Dispose() logs "Dispose". Apart from
            // logging, only isDisposed is set.
            MethodBase method = new StackTrace().GetFrame(1).GetMethod();
            Logger.Log(String.Format("WMSPlugInProperty::Dispose(bool disposing) is invoked by {0}:", method.Name));

            Logger.Log("Start to dispose WMSPlugInProperty...");
            isDisposed = true;
            Logger.Log("WMSPlugInProperty plug-in is disposed");
        }

        public void Dispose()
        {
            MethodBase method = new StackTrace().GetFrame(1).GetMethod();
            Logger.Log(String.Format("WMSPlugInProperty::Dispose() is invoked by {0}:", method.Name));

            // Dispose(true) runs before finalization is suppressed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// This method can throw RecorderException.
        /// </summary>
        protected void HandleRecorderException(int hr, string errMsg)
        {
            RecorderException rex = new RecorderException(hr, errMsg);
            Logger.LnLog(String.Format("Encountered an exception:\r\n{0}", rex.ToString()));

            // Always throws after logging, so code after a call to this method never runs.
            throw rex;            
        }

        protected void Log(string msg)
        {
            Logger.Log(msg);            
        }

        protected void LogLn(string msg)
        {
            Logger.LogLn(msg);            
        }

        protected void LnLog(string msg)
        {
            Logger.LnLog(msg);            
        }

        public void Destroy()
        {
            GC.SuppressFinalize(this);
            Dispose(false);
        }
    }
}

/*
 * Reports upload progress and status text over the named pipe. Each time the progress value or the
 * message changes, both current values go out together in one CvUploadMessage through IpcManager.
 * Setting a value equal to the current one sends nothing.
 */
using System;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Net;
using FenviNor;

namespace CaptureAndConvertUtility.Net
{
    class AzureUploadDisplayer : IProgressDisplayer
    {
        #region IProgressDisplayer
        private double progress = 0;
        double IProgressDisplayer.Progress
        {
            get 
            {
                return progress;
            }
            set
            {
                if (progress != value)
                {
                    progress = value;                    
                    // Every send carries both fields, so the receiver always has the latest text
                    // alongside each progress step.
                    SendIpcMessage();
                }
            }
        }

        private string message = null;
        string IDisplayer.Message
        {
            get
            {
                return message;
            }
            set
            {
                if (message != value)
                {
                    message = value;                    
                    SendIpcMessage();
                }
            }
        }
        #endregion

        #region IpcUtil
        public IpcUtil IpcManager { get; set; }
        #endregion
        
        
        private
        void SendIpcMessage()
        {
            // Without IpcManager or a pipe path, new values are still stored, but nothing is sent.
            if (IpcManager == null || String.IsNullOrEmpty(IpcManager.NamedPipePath))
                return;

            CvUploadMessage cm = new CvUploadMessage() { Progress = progress, Tag = new CvEventArgs(message, null) };

            IpcManager.SendMessageToPipe(cm);
        }
    }
}

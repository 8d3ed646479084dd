/*
 * Sends event data to a named pipe. An event is reduced to a serializable payload, wrapped in a
 * CvUploadMessage, binary-serialized into memory and written through a new NamedPipeClient.
 * NamedPipePath must be set first, or nothing is sent.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using ElvaRia.Upload.Components.IPC;
using ElvaRia.Upload.Components.Net;
using FenviNor;

namespace CaptureAndConvertUtility
{
    class IpcUtil
    {
        public string NamedPipePath { get; set; }

        /// <summary>
        /// A CvEventArgs that carries an exception sends only that exception, and otherwise sends
        /// itself. Other args are sent only if they implement ISerializable, and the rest are
        /// dropped.
        /// </summary>
        public void SendEventArgsToPipe(EventArgs e)
        {
            if (e == null)
                return;
            
            ISerializable msg = null;
            
            if (e is CvEventArgs)
            {
                CvEventArgs ce = (CvEventArgs)e;


                if (ce.Exception != null &&
                    ce.Exception != null)
                {
                    msg = ce.Exception;
                }
                else
                {
                    msg = ce;
                }
            }
            else if (e is ISerializable)
            {
                msg = (ISerializable) e;
            }
           
            if (msg != null)
            {
                CvUploadMessage cm = new CvUploadMessage();                
                cm.Tag = msg;

                SendMessageToPipe(cm);
            }
        }

        public 
        void SendMessageToPipe(CvUploadMessage msg)
        {
            // A missing path or message returns silently, so callers need not check first.
            if (String.IsNullOrEmpty(NamedPipePath) || msg == null)
                return;

            using (MemoryStream ms = SerializeDataToStream(msg))
            {
                using (NamedPipeClient pipeClient = new NamedPipeClient(NamedPipePath))
                {
                    pipeClient.BeginWrite(ms, 0, SeekOrigin.Begin);
                    pipeClient.EndWrite();
                }
            }
        }

        private MemoryStream SerializeDataToStream(Object obj)
        {            
            // BinaryFormatter writes the whole object graph, so every object reachable from Tag
            // must be serializable or Serialize throws.
            BinaryFormatter bf = new BinaryFormatter();
            MemoryStream ms = new MemoryStream();                

            bf.Serialize(ms, obj);

            // The caller owns the returned stream and must dispose it.
            return ms;
        }
    }
}

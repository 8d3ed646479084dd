/*
 * Abstract base whose subclasses supply property querying, a Hashtable of properties and a list
 * produced by a requirements check. The base itself holds only a logging switch and three logging
 * wrappers that forward to Logger while the switch is on.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ServiceProcess;
using System.Xml.Serialization;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace CaptureAndConvert.Utilities
{
    public abstract class DVRSystemDetector
    {
        protected bool showLogMsg = true;

        public abstract Hashtable GetProperties();
               
        public abstract IList CheckDVRSystemRequirements();

        public abstract void QueryForProperties();

        public DVRSystemDetector()
        {

        }

        /// <summary>
        /// MarshalAs U1 makes interop callers see this bool as a one-byte value in both directions.
        /// </summary>
        public bool ShowLogMsg
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return showLogMsg;
            }

            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                showLogMsg = value;
            }
        }

        /// <summary>
        /// Each wrapper checks showLogMsg at call time, so toggling ShowLogMsg affects the very
        /// next message; they are virtual so subclasses can redirect output.
        /// </summary>
        protected virtual void Log(string msg)
        {
            if (showLogMsg)
            {
                Logger.Log(msg);
            }            
        }

        protected virtual void LnLog(string msg)
        {
            if (showLogMsg)
            {
                Logger.LnLog(msg);
            }            
        }

        protected virtual void LogLn(string msg)
        {
            if (showLogMsg)
            {
                Logger.LogLn(msg);
            }            
        }

        /// <summary>
        /// Only suppresses finalization; it releases nothing.
        /// </summary>
        public void Destroy()
        {            
            GC.SuppressFinalize(this);
        }
    }
}

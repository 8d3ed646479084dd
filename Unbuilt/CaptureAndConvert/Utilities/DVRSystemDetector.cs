using System.Collections;

namespace CaptureAndConvert.Utilities
{
	/// <summary>
	/// Abstract class DVRSystemDetector.
	/// </summary>	
	public abstract class DVRSystemDetector
	{
		/// <summary>
		/// GetProperties returns a hashtable of system properties, key is property name and value is the property
		/// value.
		/// </summary>
		public abstract Hashtable GetProperties();

		/// <summary>
		/// QueryForProperties queries the system for a list of abstract System properties
		/// </summary>
		public abstract void QueryForProperties();

        /// <summary>
        /// Logging is on by default. Derived detectors turn it off through ShowLogMsg.
        /// </summary>
        public DVRSystemDetector()
		{			
            showLogMsg = true;
        }

        public bool ShowLogMsg
        {
            get { return showLogMsg; }
            set { showLogMsg = value; }
        }

        /// <summary>
        /// These wrappers send output to Logger only while showLogMsg is true. Overrides that skip
        /// the check will log even when logging is off.
        /// </summary>
        protected virtual void Log(string msg)
        {
            if (showLogMsg == true)
            {
                Logger.Log(msg);
            }
        }

        protected virtual void LnLog(string msg)
        {
            if (showLogMsg == true)
            {
                Logger.LnLog(msg);
            }
        }

        protected virtual void LogLn(string msg)
        {
            if (showLogMsg == true)
            {
                Logger.LogLn(msg);
            }
        }

        protected bool showLogMsg;
    }     
}

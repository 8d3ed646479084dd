using System;
using System.Linq;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    // The base class of all graph manager classes.
    // Each sub-class will have the responsibility to:
    //  1. Build() the filters and connections
    //  2. Start() the job
    //  3. Implement Stop()
    //  4. Implement a thread function to Run() the job
    public abstract class Graph : IDisposable
    {
        private bool isDisposed;
        protected GraphState graphState;
        protected bool isStopping;
        protected OnEvent eventCallback;
        protected OnFailure failureCallback;
        protected CaptureDevice captureDevice;

        // Subclass just to implement all these methods
        public abstract void Build();
        public abstract void Start();
        protected abstract void Run(object eventObj);// run that thread to process recording

        // used to access encapsulated variable
        public GraphState State { get { return graphState; } }

        // used to access State variables
        public OnEvent EventCallback { get { return eventCallback; } set { eventCallback = value; } }
        public OnFailure FailureCallback { get { return failureCallback; } set { failureCallback = value; } }

        // constructor
        public Graph()
        {
            isDisposed = false;
            graphState = GraphState.Init;
            isStopping = false;
            eventCallback = null;
            failureCallback = null;
        }

        public virtual void Stop()
        {
            // This only raises the flag and halts nothing itself; the thread running Run has to
            // check IsStopping.
            isStopping = true;
        }

        protected virtual void Dispose(bool disposing)
        {
            LnLog("Graph::Dispose...");
            if (!isDisposed)
            {
                Log("Graph is not disposed yet, disposing it...");
            }
            isDisposed = true;
            LogLn("Graph::Dispose done.");
        }

        /// <summary>
        /// Locks on this instance, so calls to Dispose() from several threads run one at a time.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.Synchronized)]
        public virtual void Dispose()
        {
            // GetFrame(1) is the method that called Dispose(); its name is logged to show who tore
            // the graph down. Building a stack trace is slow, so keep it out of hot paths.
            System.Reflection.MethodBase mb = new System.Diagnostics.StackTrace().GetFrame(1).GetMethod();
            LnLog(String.Format("Graph::Dispose() is invoked by {0}:", mb.Name));
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        // used to access isStop variable
        public bool IsStopping { get { return isStopping; } }

        protected void OnFailure(Exception re)
        {
            // The state is set to Error before the callback runs, so the callback already sees
            // State == Error.
            graphState = GraphState.Error;
            LnLog(String.Format("Encountered a fatal error:\r\n{0}",re.ToString()));
            // Copy the callback to a local first, so another thread setting FailureCallback to
            // null between the check and the call cannot cause a NullReferenceException.
            OnFailure callback = failureCallback;
            if (callback != null)
                callback(re);
        }

        protected void OnEvent(Int32 eventCode, Int32 param1, Int32 param2)
        {
           // With the x format, negative codes print as eight hex digits, e.g. 80030070.
           Log(String.Format("DShow event: {0:x}, Param1: {1:x}, Param2: {2:x}",
                eventCode, param1, param2));
            Log(GetDShowNotificationEventText(eventCode));
            // Same local copy as in OnFailure, so clearing EventCallback from another thread
            // cannot null it between the check and the call.
            OnEvent callback = eventCallback;
            if (callback != null)
                callback(eventCode, param1, param2);
        }

        protected virtual void Log(string msg)
        {
            Logger.Log(msg);
        }

        protected virtual void LnLog(string msg)
        {
            Logger.LnLog(msg);
        }

        protected virtual void LogLn(string msg)
        {
            Logger.LogLn(msg);
        }

        protected virtual void LogException(Exception ex)
        {
            Logger.LogException(ex);
        }

        protected virtual void HandleRecorderException(Int32 hr, string errMsg, Int32 eventCode, Int32 errorCode)
        {
            // The state is set before the throw, because code after the throw never runs in this
            // method.
            graphState = GraphState.Error;
            var re = new RecorderException(hr, errMsg, eventCode, errorCode);
            LnLog(re.ToString());
            throw re;
            // throw will jump out of this function and return to the caller which is another try-catch block
        }

        protected virtual void HandleRecorderException(Int32 hr, string errMsg)
        {
            graphState = GraphState.Error;
            var re = new RecorderException(hr, errMsg);
            LnLog(String.Format("Encountered an exception:\r\n{0}",re.ToString()));
            throw re;
        }

        protected virtual void HandleMissingComponentException(Int32 hr, string errMsg, string missingComponent)
        {
            graphState = GraphState.Error;
            var re = new MissingComponentException(hr, errMsg, missingComponent);
            LnLog(re.ToString());
            throw re;
        }

        protected virtual void HandleUnsupportedSourceException(Int32 hr, string errMsg, string filename)
        {
            graphState = GraphState.Error;
            var use = new UnsupportedSourceException(hr, errMsg, filename);
            LnLog(use.ToString());
            throw use;
        }

        protected string GetDShowNotificationEventText(Int32 lEventCode)
        {
            string eventText;//text extraced from DShow header file
            switch (lEventCode)
            {
                case 1://EC_COMPLETE//0x01 All data from a particular stream has been rendered.
                    eventText = "[EC_COMPLETE] All data from a particular stream has been rendered.";
                    break;
                case 2://EC_USERABORT//0x02 The user has terminated playback.
                    eventText = "[EC_USERABORT] The user has terminated playback.";
                    break;
                case 3://EC_ERRORABORT//0x03 An operation was aborted because of an error.
                    eventText = "[EC_ERRORABORT] An operation was aborted because of an error.";
                    break;
                case 69://0x45
                    eventText = "[EC_ERRORABORT] An operation was aborted because of an error.";
                    break;
                case 86://0x56 [EC_PREPROCESS_COMPLETE]  WM ASF Writer filter completes the pre-processing for multipass encoding.
                    eventText = "[EC_PREPROCESS_COMPLETE]  WM ASF Writer filter completes the pre-processing for multipass encoding.";
                    break;
                // The unchecked cast is needed because 0x80030070 is larger than Int32.MaxValue;
                // as an int it is -2147286928, which is what arrives in lEventCode.
                case unchecked((int)0x80030070)://There is insufficient disk space to complete operation
                    eventText = "There is insufficient disk space to complete operation";
                    break;
                // Unknown codes get this fixed text, so the result is never null.
                default:
                    eventText = "Other events";
                    break;
            }
            return eventText;
        }

        /// <summary>
        /// Lets callers skip finalization without calling Dispose; it only matters if a finalizer
        /// is declared.
        /// </summary>
        public void SuppressFinalization()
        {
            GC.SuppressFinalize(this);
        }
    }

}

/*
 * Abstract base for a processor that runs a procedure: subclasses supply Start, Stop, Abort and
 * WaitForFinish, and report progress by calling the protected OnProcedureStarted,
 * OnProcedureAborted and OnProcedureFinished methods. Each of the three events keeps its handlers
 * in a private delegate field that add and remove update with a compare-and-swap loop, so
 * concurrent subscriptions do not overwrite each other. Disposal here only sets the Disposed flag,
 * and derived classes extend Dispose(bool) for their own cleanup.
 */
using System;
using System.Collections.Generic;
using ElvaRia.Upload.Components.Controller;

namespace CaptureAndConvertUtility
{
    /// <summary>
    /// The IProcedureController is a interface of processor
    /// </summary>
    internal abstract class CvProcessor : IProcedureController, IDisposable
    {
        /// <summary>
        /// The parameter is untyped, and its meaning is left entirely to each subclass.
        /// </summary>
        public abstract void Start(object parameter);
        public abstract void Stop();
        public abstract void Abort();
        public abstract void WaitForFinish();

        #region Event for status
        private EventHandler _processStarted;

        /// <summary>
        /// Defines the event which is triggered when started to process the process
        /// </summary>
        public event EventHandler ProcedureStarted
        {
            add
            {
                // Reads the current handler list and builds a new list from it. The new list is
                // stored only if the field still holds that same snapshot. If another thread
                // changed the field meanwhile, CompareExchange returns that newer value, and the
                // loop rebuilds from it.
                EventHandler committed = _processStarted;
                EventHandler compare;
                do
                {
                    compare = committed;
                    EventHandler updated = (EventHandler)Delegate.Combine(compare, value);
                    committed = System.Threading.Interlocked.CompareExchange<EventHandler>(ref _processStarted, updated, compare);
                }
                while (committed != compare);
            }
            remove
            {
                EventHandler committed = _processStarted;
                EventHandler compare;
                do
                {
                    compare = committed;
                    // Removing a handler that is not in the list leaves the list unchanged.
                    // Removing the last handler gives null, which the On methods treat as having
                    // no subscribers.
                    EventHandler updated = (EventHandler)Delegate.Remove(compare, value);
                    committed = System.Threading.Interlocked.CompareExchange<EventHandler>(ref _processStarted, updated, compare);
                }
                while (committed != compare);
            }
        }

        private EventHandler _processAborted;

        /// <summary>
        /// Defines the event which is triggered when the process have been aborted by anyone
        /// </summary>
        public event EventHandler ProcedureAborted
        {
            add
            {
                // Same lock-free update as ProcedureStarted, applied to the aborted handlers.
                EventHandler committed = _processAborted;
                EventHandler compare;
                do
                {
                    compare = committed;
                    EventHandler updated = (EventHandler)Delegate.Combine(compare, value);
                    committed = System.Threading.Interlocked.CompareExchange<EventHandler>(ref _processAborted, updated, compare);
                }
                while (committed != compare);
            }
            remove
            {
                EventHandler committed = _processAborted;
                EventHandler compare;
                do
                {
                    compare = committed;
                    EventHandler updated = (EventHandler)Delegate.Remove(compare, value);
                    committed = System.Threading.Interlocked.CompareExchange<EventHandler>(ref _processAborted, updated, compare);
                }
                while (committed != compare);
            }
        }

        private EventHandler _processFinished;

        /// <summary>
        /// Defines the event which is triggered when the process have been finished
        /// </summary>
        public event EventHandler ProcedureFinished
        {
            add
            {
                // Same lock-free update as ProcedureStarted, applied to the finished handlers.
                EventHandler committed = _processFinished;
                EventHandler compare;
                do
                {
                    compare = committed;
                    EventHandler updated = (EventHandler)Delegate.Combine(compare, value);
                    committed = System.Threading.Interlocked.CompareExchange<EventHandler>(ref _processFinished, updated, compare);
                }
                while (committed != compare);
            }
            remove
            {
                EventHandler committed = _processFinished;
                EventHandler compare;
                do
                {
                    compare = committed;
                    EventHandler updated = (EventHandler)Delegate.Remove(compare, value);
                    committed = System.Threading.Interlocked.CompareExchange<EventHandler>(ref _processFinished, updated, compare);
                }
                while (committed != compare);
            }
        }
        #endregion

        #region IDisposable
        /// <summary>
        /// Check if object have been disposed
        /// </summary>
        public bool Disposed { get; protected set; }

        /// <summary>
        /// Constructor
        /// </summary>
        public CvProcessor()
        {
            // A new instance always starts as not disposed.
            this.Disposed = false;
        }

        /// <summary>
        /// This is ensure programme is disposed when GC
        /// </summary>
        ~CvProcessor()
        {
            // Passing false marks this as the finalizer path, where overrides of Dispose(bool) can
            // tell they were not called from Dispose().
            Dispose(false);
        }

        /// <summary>
        /// This is the way programme to dispose
        /// Do not call manually, use using(Object a = new Object()){}
        /// </summary>
        public virtual void Dispose()
        {
            Dispose(true);

            // Once explicit disposal has run, the finalizer is no longer needed, so the GC is told
            // to skip it.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// This is ensure the class is disposed in proper way
        /// </summary>
        /// <param name="blDisposing"></param>
        protected virtual void Dispose(bool blDisposing)
        {
            // A second call finds the flag already set and does nothing. An override that calls
            // this base method inherits that flag handling.
            if (!Disposed)
                Disposed = true;
        }

        protected virtual void OnProcedureStarted(EventArgs e)
        {
            // Handlers run synchronously on the calling thread, with this object as sender.
            // Nothing happens when no handler is subscribed.
            if (_processStarted != null)
                this._processStarted(this, e);
        }

        protected virtual void OnProcedureAborted(EventArgs e)
        {
            // Raised by subclasses when the procedure is aborted, in the same synchronous way as
            // the started event.
            if (_processAborted != null)
                this._processAborted(this, e);
        }
        protected virtual void OnProcedureFinished(EventArgs e)
        {
            // Raised by subclasses when the procedure finishes, in the same synchronous way as the
            // started event.
            if (_processFinished != null)
                this._processFinished(this, e);
        }
        #endregion
    }
}

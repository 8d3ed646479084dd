using System;
using System.Threading;

namespace CaptureAndConvert.Utilities
{
    /// <summary>
    /// Creates the worker threads of the graphs, with or without a start argument.
    /// </summary>
    public static class ThreadFactory
    {
        public static Thread CreateThread(ThreadStart start)
        {
            return new Thread(start);
        }

        public static Thread CreateThread(ParameterizedThreadStart start)
        {
            return new Thread(start);
        }

        /// <summary>
        /// Runs the work on a thread pool thread.
        /// </summary>
        public static bool QueueUserWorkItem(ThreadStart work)
        {
            return ThreadPool.QueueUserWorkItem(state => work());
        }

        /// <summary>
        /// Runs the work with its state on a thread pool thread.
        /// </summary>
        public static bool QueueUserWorkItem(WaitCallback work, object state)
        {
            return ThreadPool.QueueUserWorkItem(work, state);
        }
    }
}

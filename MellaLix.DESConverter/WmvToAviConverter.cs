/*
 * Adds no conversion steps to VideoConverter: the constructor passes its arguments straight to the
 * base, and the public Dispose calls the protected overload with true, which runs the base cleanup
 * once and then marks the instance disposed.
 */
using System;
using System.Diagnostics;

namespace MellaLix.DESConverter
{
    public class WmvToAviConverter : VideoConverter
    {
        /// <summary>
        /// Guards this override only, so repeat calls skip the base cleanup.
        /// </summary>
        private bool disposed = false;

        public WmvToAviConverter(ClipEntry[] srcClipEntries, string targetClipName, SupportedCompressors videoCompressor, ConvertPath convertPath)
            : base(srcClipEntries, targetClipName, videoCompressor, convertPath)
        {
        }


        /// <summary>
        /// base.Dispose runs in finally even if derived cleanup throws. The completion trace is
        /// written on every call, including repeat calls that skip the base.
        /// </summary>
        protected override void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            if (!disposed)
            {
                Trace.WriteLine("Start to dispose WmvToAviConverter...");

                try
                {
                    if (disposing)
                    {
                        // Writes an empty trace line only when disposing is true; nothing is
                        // released here.
                        Trace.WriteLine("");
                    }

                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            // If the base cleanup throws, this line is never reached, so a later call tries the
            // base cleanup again.
            disposed = true;
            Trace.WriteLine("WmvToAviConverter is successfully disposed.");
        }

        public override void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}

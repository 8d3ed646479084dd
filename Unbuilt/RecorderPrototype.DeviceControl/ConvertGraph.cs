/*
 * Base for graphs that convert a source file into numbered target files. It checks that the source
 * file and target directory exist when they are set, and it builds each output name from the path,
 * base name, index and extension. Progress is reported through a stored value, and completion is
 * signalled through an optional callback. Disposal runs through the base graph once, then marks
 * the state as disposed.
 */
namespace RecorderPrototype.DeviceControl
{
    using System;
    using System.Runtime.InteropServices;
    using System.Threading;
    using System.IO;

    public abstract class ConvertGraph : Graph
    {
        private bool isDisposed;
        protected string sourceFilename;
        protected string targetPath;
        protected string targetBasename;
        protected string targetFileExtension;
        protected long[] splitFrames;
        protected long[] splitKeyFrames;
        protected bool[] createChapters;
        protected long videoDuration;
        protected double convertProgress;
        protected Thread runThread;
        protected OnComplete completeCallback;

        public double Progress
        {
            get
            {
                return this.convertProgress;
            }
        }

        public string SourceFilename 
        {
            set
            {
                // File.Exists returns false for null or empty strings, so those also throw
                // FileNotFoundException and the old value is kept.
                if (!File.Exists(value))
                {
                    throw new FileNotFoundException(value);
                }
                this.sourceFilename = value;
            }
            get
            {
                return this.sourceFilename;
            }
        }

        public string TargetPath
        {
            get
            {
                return this.targetPath;
            }
            set
            {
                if (!Directory.Exists(value))
                {
                    throw new DirectoryNotFoundException(value);
                }
                this.targetPath = value;
            }
        }

        public OnComplete CompleteCallback
        {
            set
            {
                this.completeCallback = value;
            }
            get
            {
                return this.completeCallback;
            }
        }

        protected void OnComplete()
        {
            // With no callback registered, completion is skipped silently.
            if (this.completeCallback != null)
            {
                this.completeCallback();
            }
        }

        protected string GetTargetFilename(int n)
        {
            // No separator is inserted, so targetPath must end with one. Path out\, base name
            // clip, extension .avi and n 2 give out\clip-2.avi.
            return string.Concat(new object[]{ this.targetPath, this.targetBasename, "-", n, this.targetFileExtension});
        }

        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (!this.isDisposed)
            {
                try
                {
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            // These two assignments run on every call, including repeat calls after the first
            // disposal.
            this.isDisposed = true;
            this.graphState = GraphState.Disposed;
        }
    }
}

/*
 * Abstract factory; each subclass decides which DVRSystemDetector to create.
 */
using System.ServiceProcess;
using System.Runtime.InteropServices.ComTypes;

namespace CaptureAndConvert.Utilities
{
    public abstract class DVRSystemDetectorFactory
    {
        public abstract DVRSystemDetector CreateDVRSystemDetector();
    }
}

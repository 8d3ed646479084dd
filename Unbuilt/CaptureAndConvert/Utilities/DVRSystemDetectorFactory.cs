namespace CaptureAndConvert.Utilities
{
    /// <summary>
    /// Factory pattern. Creates a DVRSystemDetector object.
    /// </summary>
    public abstract class DVRSystemDetectorFactory
    {
        /// <summary>
        /// Creates DVRSystemDetector 
        /// </summary>
        /// <returns>A DVRSystemDetector instance</returns>
        public abstract DVRSystemDetector CreateDVRSystemDetector();
    }
}

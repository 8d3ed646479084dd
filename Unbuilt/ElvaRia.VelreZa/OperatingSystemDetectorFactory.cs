#region Using directives

using System.Windows.Forms;
using DirectShowLib;
using ElvaRia.ElvaRiaLib;

#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// DVR System Detector Factory. 
    /// </summary>
    public class OperatingSystemDetectorFactory : DVRSystemDetectorFactory
    {        

        public OperatingSystemDetectorFactory()
        {
        }

        /// <summary>
        /// Create a DVR system detector. 
        /// </summary>
        /// <returns></returns>
        public override DVRSystemDetector CreateDVRSystemDetector()
        {
            // Each call returns a new detector; none is cached.
            DVRSystemDetector detector = new OperatingSystemDetector(); 
            return detector; 
        }
    }
}

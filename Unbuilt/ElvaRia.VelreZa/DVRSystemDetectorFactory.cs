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
    public abstract class DVRSystemDetectorFactory
    {        
        /// <summary>
        /// Create a DVR system detector. 
        /// </summary>
        /// <returns></returns>
        public abstract DVRSystemDetector CreateDVRSystemDetector();         

        /// <summary>
        /// Subclasses decide which detector type CreateDVRSystemDetector returns.
        /// </summary>
        public DVRSystemDetectorFactory()
        {
        }
    }
}

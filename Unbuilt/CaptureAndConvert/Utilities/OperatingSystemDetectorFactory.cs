/*
 * A factory whose CreateDVRSystemDetector returns a new OperatingSystemDetector on every call,
 * typed as DVRSystemDetector.
 */
using System.Runtime.CompilerServices;
//
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Utilities
{
	public class OperatingSystemDetectorFactory : DVRSystemDetectorFactory
	{
		public OperatingSystemDetectorFactory()
		{
		}
		public override DVRSystemDetector CreateDVRSystemDetector()
		{
			return new OperatingSystemDetector();
		}
	} // End of class
} // End of namespace CaptureAndConvert.Utilities

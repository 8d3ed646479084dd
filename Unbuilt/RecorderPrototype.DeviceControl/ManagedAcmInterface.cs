/*
 * Exposes a static call that forwards straight to Module.PrintDriverDetails.
 */
namespace RecorderPrototype.DeviceControl
{
    public class ManagedAcmInterface
    {
        public static void PrintDriverDetails()
        {
            Module.PrintDriverDetails();
        }
    }
}

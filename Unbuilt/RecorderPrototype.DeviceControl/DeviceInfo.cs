/*
 * Pairs a device name with an instance number; matching uses only Name.
 */
namespace RecorderPrototype.DeviceControl
{
    public class DeviceInfo
    {
        public string Name;
        public int Instance;
    }
}

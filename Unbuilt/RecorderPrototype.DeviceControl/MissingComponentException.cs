/*
 * Recorder exception that also carries the name of the absent component, readable through
 * MissingComponent.
 */
namespace RecorderPrototype.DeviceControl
{
    public partial class MissingComponentException : RecorderException
    {
        private string missingComponent;

        public string MissingComponent
        {
            get
            {
                return this.missingComponent;
            }
        }
    }
}

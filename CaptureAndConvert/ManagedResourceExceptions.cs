/*
 * Declares three exception types that add no members. Each constructor passes its arguments
 * unchanged to MissingComponentException or RecorderException, so callers can catch the case by
 * type.
 */
namespace CaptureAndConvert
{
    public class MissingElecardComponentException : MissingComponentException
    {
        public MissingElecardComponentException(string message) :
            base(message)
        {

        }

        public MissingElecardComponentException(int hr, string message, string missingComponent) :
            base(hr, message, missingComponent)
        {

        }
    }

    public class UnsupportedDivXVersionException : RecorderException
    {
        public UnsupportedDivXVersionException(int hr, string message) :
            base(hr, message)
        {

        }
    }

    public class UnsupportedAVC2WMVVersionException : RecorderException
    {
        public UnsupportedAVC2WMVVersionException(int hr, string message) :
            base(hr, message)
        {

        }
    }
}

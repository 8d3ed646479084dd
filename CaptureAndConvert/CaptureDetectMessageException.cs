/*
 * Exception that carries only a message, which it hands unchanged to RecorderException.
 */
namespace CaptureAndConvert
{
    public class CaptureDetectMessageException : RecorderException
    {
        public CaptureDetectMessageException(string message)
            : base(message)
        {
        }
    }
}

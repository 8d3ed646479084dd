using FenviNor.Log;

namespace CaptureAndConvertUtility
{
    public class CvLog : LoggerManager<CvLogger>
    {
        /// <summary>
        /// The static constructor sets CategoryName before any logging call on CvLog.
        /// </summary>
        static CvLog()
        {
            // Must set CategoryName as the following statement in every child class of LoggerManager
            CategoryName = "CaptureAndConvert";
        }
    }
}

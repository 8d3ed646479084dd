/*
 * Holds shared constants: three thread wait times, a web service timeout in milliseconds, and a
 * relative working-directory path for an upload service.
 */
namespace CaptureAndConvertUtility
{
    class CacConstants
    {
        public const int THREAD_WAIT_TIME_MIN = 100;
        public const int THREAD_WAIT_TIME_NORMAL = 2000;
        public const int THREAD_WAIT_TIME_MAX = 4000;
    
        public const int HOME_WEB_SERVICE_TIMEOUT = 300000; // 5 minutes
        public const string HOME_SERVICE_WORKING_DIR = @"ElvaRia\ElvaRia Online\Upload Service\";

    }
}

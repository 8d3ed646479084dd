/*
 * Device search callback signatures: requesting application, country code and, in the second,
 * tuner identity details.
 */
namespace CaptureAndConvert.Graphs
{
    using CaptureAndConvert;

    public delegate void DeviceFindDelegate(ApplicationSource appSrc, int countryCode);
    public delegate void DeviceFindDelegate2(ApplicationSource appSrc, int countryCode, byte tunerFriendlyID, byte numberOfPrecedentDiffTuners, CV_TUNER tunerName);
}

/*
 * Shared DirectShow helper, reached through a lazily created single instance plus static members.
 * Its static OS detector is assigned by each PlaybackGraph constructor and read by graph
 * subclasses when they choose decoders. Errors are logged before a VelreZaException is thrown, so
 * the message is recorded even when a caller catches it. It also provides cleanup of .grf files,
 * overloads that funnel into one filter-loading routine, a four-part version-string reader and an
 * hours:minutes:seconds.milliseconds formatter.
 */
namespace ElvaRia.VelreZa;

using System;
using System.Diagnostics;
using System.IO;
using ElvaRia.VelreZa.BuildRenderer;

/// <summary>
/// CVEditPlayerDShowUtils is single-ton.
/// </summary>
public partial class CVEditPlayerDShowUtils
{
    /// <summary>
    /// Holds the single instance. It is created on the first Instance() call and reused afterwards,
    /// since the protected constructor blocks outside creation.
    /// </summary>
    private static CVEditPlayerDShowUtils? utility = null;

    /// <summary>
    /// Each new PlaybackGraph replaces this, so it always reflects the detector from the most
    /// recently constructed graph.
    /// </summary>
    public static OperatingSystemDetector? osDetector;

    public static Guid Guid_WDMStreamingMultiplexer = new Guid("{7A5DE1D3-01A1-452C-B481-4FA2B96271E8}");

    protected CVEditPlayerDShowUtils()
    {
    }

    /// <summary>
    /// This is the way to access the utility.
    /// </summary>
    public static CVEditPlayerDShowUtils Instance()
    {
        if (CVEditPlayerDShowUtils.utility == null)
        {
            CVEditPlayerDShowUtils.utility = new CVEditPlayerDShowUtils();
        }
        return CVEditPlayerDShowUtils.utility;
    }

    /** Handle Exceptions and Errors.
     */

    public void HandleException(int hr, String msg)
    {
        VelreZaException ex = null;

        ex = new VelreZaException(hr, msg);
        Logger.Log(ex.ToString());

        throw ex;
    }

    /**
    * Remove the files with .grf
    */

    public void RemoveTempGraphFiles(String grfFilePath)
    {
        try
        {
            // Only the top level of the folder is searched, with no recursion. A folder that does
            // not exist makes GetFiles throw, which lands in the catch below.
            string[] fileArray = Directory.GetFiles(grfFilePath, "*.grf");
            for (int k = 0; k < fileArray.Length; k++)
            {
                if (System.IO.File.Exists(fileArray[k]))
                {
                    // Resetting the attributes to Archive clears a read-only flag, which would
                    // otherwise make Delete fail.
                    System.IO.File.SetAttributes(fileArray[k], FileAttributes.Archive);
                    System.IO.File.Delete(fileArray[k]);
                }
            }
        }
        catch(Exception ex)
        {
            // The first failure ends the loop, so files after the failing one stay on disk.
            // Nothing is rethrown.
            Logger.LogLn(ex.ToString());
        }
    }

    public static unsafe int LoadFilter(IBaseFilter** pF, _GUID* clsidDeviceClass, String[] possibleNames)
    {
        // Requests a count of one for a list of candidate names.
        return LoadFilter(pF, clsidDeviceClass, possibleNames, 1);
    }

    public static unsafe int LoadFilter(IBaseFilter** pF, _GUID* clsidDeviceClass, String name, int num)
    {
        // Wraps the single name in a one-element array so both overloads share the array-based
        // routine.
        string[] names = new string[1];
        names[0] = name;
        return LoadFilter(pF, clsidDeviceClass, names, num);
    }

    public static unsafe void PrintFilterDetails(IBaseFilter* pFilter)
    {
        int i;

        if (pFilter == null)
        {
            throw new VelreZaException(unchecked((int)0x80004002), "IBaseFilter has a NULL reference.");
        }

        // Every detail string is logged on its own line, in the order returned.
        string[] fDetails = GetFilterDetails(pFilter);

        for (i = 0; i < fDetails.Length; i++)
        {
            Logger.Log(fDetails[i]);
        }
    }

    // arguments: 
    /* filePath accepts full path string
     * 
     * returns file version string
     * 
     * e.g. if filePath = "c:\windows\system32\MSVFW32.dll", 
     * returns = 6.1.7600.16385
     */

    public static string GetDllOrAxFileVersion(String filePath)
    {
        string[] fileVersionArray;
        FileVersionInfo myFileVersionInfo = null;
        fileVersionArray = null;
        myFileVersionInfo = null;

        try
        {
            // Only a missing file is handled here, returning an empty string. Other exceptions
            // from GetVersionInfo reach the caller.
            myFileVersionInfo = FileVersionInfo.GetVersionInfo(filePath);
        }
        catch (System.IO.FileNotFoundException)
        {
            Logger.Log(String.Format("Could not find file {0}", filePath));
            return "";
        }

        {
            // Builds major.minor.build.private from the numeric file-version fields rather than
            // from the version text stored in the file.
            fileVersionArray = new string[7];
            fileVersionArray[0] = myFileVersionInfo.FileMajorPart.ToString();
            fileVersionArray[1] = ".";
            fileVersionArray[2] = myFileVersionInfo.FileMinorPart.ToString();
            fileVersionArray[3] = ".";
            fileVersionArray[4] = myFileVersionInfo.FileBuildPart.ToString();
            fileVersionArray[5] = ".";
            fileVersionArray[6] = myFileVersionInfo.FilePrivatePart.ToString();
            return String.Concat(fileVersionArray);
        }
    }

    public static String FormatNanoSeconds(long value)
    {
        string[] timeElaspedStrArray = null;

        // The integer division drops the fraction, and value2 holds whole seconds from here on.
        int value2 = (int)(value / CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC);
        // Hours are not wrapped at 24, and PadLeft only sets a minimum width. So 90,000 seconds
        // formats as "25:00:00.000", and 100 hours or more shows three digits.
        int hour = (value2 / 60) / 60;
        int msec;

        // The millisecond field is the part of value below one second. With value = 37,250,030,000
        // (3725.003 s) this gives hour 1, min 2, seconds 5 and msec 3, so "01:02:05.003".
        msec = (int)(value / (CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC / 1000) % 1000);

        int min = (value2 / 60) % 60;
        // value2 is reused to hold the seconds left over within the current minute.
        value2 = value2 % 60;

        timeElaspedStrArray = new string[4];
        timeElaspedStrArray[0] = hour.ToString().PadLeft(2, '0');
        timeElaspedStrArray[1] = min.ToString().PadLeft(2, '0');
        timeElaspedStrArray[2] = value2.ToString().PadLeft(2, '0');
        timeElaspedStrArray[3] = msec.ToString().PadLeft(3, '0');

        String timelapse = String.Format("{0}:{1}:{2}.{3}", timeElaspedStrArray);

        return timelapse;

    }

    /// <summary>
    /// These private wrappers forward straight to Logger with no timestamp prefix, unlike the
    /// PlaybackGraph logging methods.
    /// </summary>
    private static void LnLog(String msg)
    {
        Logger.LnLog(msg);
    }

    private static void Log(String msg)
    {
        Logger.Log(msg);
    }

    private static void LogLn(String msg)
    {
        Logger.LogLn(msg);
    }
}

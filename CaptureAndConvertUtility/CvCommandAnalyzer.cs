/*
 * Turns the process's command-line arguments into one configured processor. GetProcessor finds the
 * "-cmd" switch, reads the word after it and hands off to a builder for image work, video
 * conversion, upload or library conversion. Each builder creates its processor, rescans the whole
 * argument array from the start and copies the value after each recognised option into a property,
 * trimming quotes and spaces through TrimParameter. The argument array given to the constructor is
 * the only shared state, and nothing is parsed until GetProcessor is called. Failures are logged
 * through LoggerManager and, apart from thread aborts, end as a null result rather than an
 * exception.
 */
using System;
using CaptureAndConvertUtility.Net;
using CaptureAndConvertUtility.Graphic;
using ElvaRia.Upload.Components.Controller;
using CaptureAndConvertUtility.Conversion;
using ElvaRia.Upload.Components.Controller.Database;
using FenviNor.Log;

namespace CaptureAndConvertUtility
{
    /// <summary>
    /// Holds one argument array and builds a processor from it on demand; each call to GetProcessor
    /// creates a fresh processor and keeps no parse state between calls.
    /// </summary>
    class CvCommandAnalyzer
    {
        /// <summary>
        /// Switch that selects the command; it is matched ignoring case anywhere in the array, and
        /// the argument right after it names the command.
        /// </summary>
        private const string PARA_CMD  = "-cmd";

        /// <summary>
        /// Command word and options for the image processor; command words are compared
        /// case-sensitively, option names ignoring case.
        /// </summary>
        private const string PARA_CMD_VALUE_IMAGE = "image";
        private const string PARA_CMD_IMAGE_METHOD_NAME = "-method";
        private const string PARA_CMD_IMAGE_SRC_FILE = "-src";
        private const string PARA_CMD_IMAGE_DES_FILE = "-des";

        /// <summary>
        /// Video conversion options. "-src" and "-des" share their text with the image and upload
        /// options, and "-pipe" with upload; this causes no clash because only the builder for the
        /// chosen command scans for them.
        /// </summary>
        private const string PARA_CMD_VALUE_VIDEO = "video";
        private const string PARA_CMD_SRC_VIDEO = "-src";
        private const string PARA_CMD_DES_VIDEO = "-des";
        private const string PARA_CMD_VIDEO_PROFILE = "-profile";
        private const string PARA_CMD_PIPE_CHANNEL = "-pipe";
        /// <summary>
        /// Profile type, conversion strategy, profile value and bitrate are parsed with TryParse,
        /// so an unparsable value leaves the property at whatever the processor already holds.
        /// </summary>
        private const string PARA_CMD_PROFILE_TYPE = "-profiletype";
        private const string PARA_CMD_CONVERSION_STRATEGY = "-conversionstrategy";
        private const string PARA_CMD_PROFILE_VALUE = "-profilevalue";
        private const string PARA_CMD_USER_KBPS = "-kbps";

        /// <summary>
        /// Both values are read as integers and cast straight to their enum types, so a number the
        /// enum doesn't define is still stored.
        /// </summary>
        private const string PARA_CMD_MP4_PROFILE = "-mp4profile";
        private const string PARA_CMD_H264_ENCODER = "-h264encoder";
  
        /// <summary>
        /// Upload options; an empty or non-numeric "-datalocation" value becomes 0 rather than
        /// being skipped.
        /// </summary>
        private const string PARA_CMD_VALUE_UPLOAD = "upload";
        private const string PARA_CMD_SRC_FILE = "-src";
        private const string PARA_CMD_SRC_FILE_CHECKSUM = "-checksum";
        private const string PARA_CMD_USER_NAME = "-usr";
        private const string PARA_CMD_PASSWORD = "-pw";
        private const string PARA_CMD_DATA_LOCATION = "-datalocation";

        /// <summary>
        /// Library conversion options; numbers here go through Parse, so a malformed value throws
        /// and makes GetProcessor return null.
        /// </summary>
        private const string PARA_CMD_VALUE_LIBRARY_VIDEO_CONVERSION = "libraryconversion";
        private const string PARA_CMD_DATABASE_FILE_PATH = "-database";
        private const string PARA_CMD_BINARY_FOLDER_PATH = "-binarydirpath";
        private const string PARA_CMD_ASPECT_RATIO = "-aspectratio";
        private const string PARA_CMD_VIDEO_ID  = "-videoid";
        private const string PARA_CMD_FOLDER_ID = "-folderid";
        private const string PARA_CMD_FOLDER_PATH = "-folderpath";
        private const string PARA_CMD_INCLUDE_SUBFOLDER = "-includesubfolder";

        /// <summary>
        /// The arguments exactly as passed to the constructor, possibly null; every builder walks
        /// it again from index 0, so options may appear before or after "-cmd".
        /// </summary>
        private String[] arrArgs;

        /// <summary>
        /// Only stores the array; no checks happen here, and a null array is handled later by
        /// GetProcessor returning null.
        /// </summary>
        public CvCommandAnalyzer(String[] lpArrArgs)
        {
            arrArgs = lpArrArgs;
        }


        /// <summary>
        /// Returns the processor for the first recognised command, or null when the array is null,
        /// no "-cmd" is followed by a known word, or a step throws. Example: { "-src", "a.avi",
        /// "-cmd", "video", "-des", "b.wmv" } skips the first two entries, matches "-cmd" at index
        /// 2, reads "video" at index 3 and returns a conversion processor whose builder then picks
        /// up both paths from a fresh scan.
        /// </summary>
        public IProcedureController GetProcessor()
        {
            try
            {
                if (arrArgs == null)
                {
                    return null;
                }

                // The index is advanced inside the loop when a command value is consumed, so that
                // value is never itself tested as "-cmd".
                for (int i = 0; i < arrArgs.Length; i++)
                {
                    String strPara = null;
                    try
                    {
                        strPara = TrimParameter(arrArgs[i]);

                        // TrimParameter never returns null, so the Length check only rules out
                        // empty arguments before the case-insensitive match, which also accepts
                        // "-CMD".
                        if ((strPara.Length > 0) && (String.Compare(CvCommandAnalyzer.PARA_CMD, strPara, true) == 0))
                        {
                            // When "-cmd" is the last argument there is no value to read, strPara
                            // keeps "-cmd", none of the command words match and the loop ends.
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);
                            }

                            // Command words match case-sensitively: "video" is accepted but
                            // "Video" is not, and the scan then continues after the consumed
                            // value, looking for another "-cmd".
                            if (String.Compare(CvCommandAnalyzer.PARA_CMD_VALUE_IMAGE, strPara) == 0)
                            {
                                return GetVideoImageProcessor();
                            }
                            else if (String.Compare(CvCommandAnalyzer.PARA_CMD_VALUE_VIDEO, strPara) == 0)
                            {
                                return GetVideoConversionProcessor();
                            }
                            else if (String.Compare(CvCommandAnalyzer.PARA_CMD_VALUE_UPLOAD, strPara) == 0)
                            {
                                return GetAzureUploadProcessor();
                            }
                            else if (String.Compare(CvCommandAnalyzer.PARA_CMD_VALUE_LIBRARY_VIDEO_CONVERSION, strPara) == 0)
                            {
                                return GetLibraryVideoProcessor();
                            }
                        }
                    }
                    catch (System.Threading.ThreadAbortException lpThreadAbortException)
                    {
                        // A thread abort is passed on instead of being logged and turned into a
                        // null result.
                        throw lpThreadAbortException;
                    }
                    catch (Exception lpException)
                    {
                        // The upload and library builders have no handlers of their own, so a
                        // parse error inside them, such as "-folderid abc", lands here: it is
                        // logged and the whole lookup returns null without trying later arguments.
                        LoggerManager<CvLogger>.RecordMessage(lpException, null, "{5016A149-C986-4362-96EE-AD2FD7B2AB83}");
                        return null;
                    }
                }

                // Reached when no "-cmd" is followed by a known command word.
                return null;
            }
            catch (System.Threading.ThreadAbortException lpThreadAbortException)
            {
                throw lpThreadAbortException;
            }
            catch (Exception lpException)
            {
                LoggerManager<CvLogger>.RecordMessage(lpException, null, "{37F7CEB3-DAC6-4756-BB6C-6E8FB5F16F6D}");
                return null;
            }
        }

        /// <summary>
        /// Builds the image processor from "-src", "-des" and "-method", each taking the next
        /// argument as its value; a later repeat of an option overwrites the earlier value.
        /// </summary>
        private CvGraphicProcessor GetVideoImageProcessor()
        {
            CvGraphicProcessor lpCvGraphicProcessor = null;
            try
            {
                lpCvGraphicProcessor = new CvGraphicProcessor();
                // The scan starts at index 0 and passes over "-cmd" and "image" because they match
                // no option here.
                for (int i = 0; i < arrArgs.Length; i++)
                {
                    String strPara = null;
                    try
                    {
                        strPara = TrimParameter(arrArgs[i]);

                        if (String.Compare(CvCommandAnalyzer.PARA_CMD_IMAGE_SRC_FILE, strPara, true) == 0)
                        {
                            // If an option is the last argument it has no value, so it is ignored
                            // and the property keeps its default; every option below follows the
                            // same rule.
                            if (i < (arrArgs.Length - 1))
                            {
                                // Pre-increment consumes the value, so it is never tested as an
                                // option name: in "-src -des out.png" the source path becomes
                                // "-des" and "out.png" is then skipped as unrecognised.
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvGraphicProcessor.SourceFilePath = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_IMAGE_DES_FILE, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvGraphicProcessor.DestinationImageFilePath = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_IMAGE_METHOD_NAME, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvGraphicProcessor.MethodName = strPara;
                            }
                        }
                    }
                    catch (Exception lpException)
                    {
                        // A failure on one argument is logged and the scan moves on, so the
                        // remaining options are still applied.
                        LoggerManager<CvLogger>.RecordMessage(lpException, null, "{44ED80EC-48FA-4f0e-8B8E-019ACB522139}");
                    }
                }

                // Returned even when no option matched, leaving every property at the processor's
                // own defaults.
                return lpCvGraphicProcessor;
            }
            catch (Exception lpException)
            {
                LoggerManager<CvLogger>.RecordMessage(lpException, null, "{E141DE12-B142-4655-97BE-91EC674A6E53}");
                // Only reached if construction or code outside the per-argument handler throws;
                // the caller then receives null.
                return null;
            }
        }
       
        /// <summary>
        /// Builds the conversion processor: path options are copied as text, while profile type,
        /// bitrate, profile value, conversion strategy, MP4 profile and encoder are parsed as
        /// integers.
        /// </summary>
        private CvConversionProcessor GetVideoConversionProcessor()
        {
            CvConversionProcessor lpCvConversionProcessor = null;
            try
            {
                lpCvConversionProcessor = new CvConversionProcessor();
                for (int i = 0; i < arrArgs.Length; i++)
                {
                    String strPara = null;
                    try
                    {
                        strPara = TrimParameter(arrArgs[i]);

                        if (String.Compare(CvCommandAnalyzer.PARA_CMD_SRC_VIDEO, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvConversionProcessor.SourceFilePath = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_DES_VIDEO, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvConversionProcessor.DestinationFilePath = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_VIDEO_PROFILE, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                // The library builder reads the same "-profile" option into its
                                // own ProfileFilePath.
                                lpCvConversionProcessor.ProfileFilePath = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_PIPE_CHANNEL, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvConversionProcessor.NamedPipePath = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_PROFILE_TYPE, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                // On failure TryParse leaves the property untouched, so
                                // "-profiletype x" keeps the processor default instead of raising,
                                // while "-profiletype 2" stores 2.
                                int nNewPara = 0;
                                if (Int32.TryParse(strPara, out nNewPara))
                                {
                                    lpCvConversionProcessor.ProfileType = nNewPara;
                                }
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_USER_KBPS, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                int nNewPara = 0;
                                if (Int32.TryParse(strPara, out nNewPara))
                                {
                                    // Stored unchanged with no range check, so 0 or a negative
                                    // number passes through.
                                    lpCvConversionProcessor.UserVideoBitrateKBPS = nNewPara;
                                }
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_PROFILE_VALUE, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                // The -1 start value is never used: TryParse overwrites it, and
                                // the property is only set when parsing succeeds.
                                Int32 nNewPara = -1;
                                if (Int32.TryParse(strPara, out nNewPara))
                                {
                                    // The cast does not check the number against the enum, so any
                                    // integer is accepted here and for the conversion strategy
                                    // below.
                                    lpCvConversionProcessor.UserProfileValue = (ElvaRia.Components.ProfileManager.Profiles)nNewPara;
                                }
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_CONVERSION_STRATEGY, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                Int32 nNewPara = -1;
                                if (Int32.TryParse(strPara, out nNewPara))
                                {
                                    lpCvConversionProcessor.UserConversionStrategy = (ElvaRia.Components.MediaEditor.VideoConversion.ConversionStrategy)nNewPara;
                                }
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_MP4_PROFILE, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                Int32 nNewPara = 0;
                                if (Int32.TryParse(strPara, out nNewPara))
                                {
                                    lpCvConversionProcessor.Mp4Profile = (CaptureAndConvert.MP4Profiles)nNewPara;
                                }
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_H264_ENCODER, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                Int32 nNewPara = 0;
                                if (Int32.TryParse(strPara, out nNewPara))
                                {
                                    lpCvConversionProcessor.H264Encoder = (CaptureAndConvert.H264Encoder)nNewPara;
                                }
                            }
                        }
                    }
                    catch (System.Threading.ThreadAbortException lpThreadAbort)
                    {
                        throw lpThreadAbort;
                    }
                    catch (Exception lpException)
                    {
                        // Logged per argument so one bad value doesn't stop the remaining options
                        // from being applied.
                        LoggerManager<CvLogger>.RecordMessage(lpException, null, "{593DA6C4-10BA-41fa-AD1E-10054944862F}");
                    }
                }

                // Returned with whatever options were found; unmatched properties keep their
                // defaults.
                return lpCvConversionProcessor;
            }
            catch (System.Threading.ThreadAbortException lpThreadAbort)
            {
                throw lpThreadAbort;
            }
            catch (Exception lpException)
            {
                LoggerManager<CvLogger>.RecordMessage(lpException, null, "{EE1C456E-94FD-45ed-89E1-A7EB304FBA2B}");
                return null;
            }
        }

        [Obsolete("Use GetAzureUploadProcessor instead.", true)]
        private CvUploadProcessor GetUploadProcessor()
        {
            CvUploadProcessor lpCvUploadProcessor = null;
            try
            {
                lpCvUploadProcessor = new CvUploadProcessor();
                for (int i = 0; i < arrArgs.Length; i++)
                {
                    String strPara = null;
                    try
                    {
                        strPara = TrimParameter(arrArgs[i]);

                        if (String.Compare(CvCommandAnalyzer.PARA_CMD_SRC_FILE, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvUploadProcessor.SourceFilePath = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_SRC_FILE_CHECKSUM, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvUploadProcessor.FileChecksum = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_PIPE_CHANNEL, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvUploadProcessor.NamedPipePath = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_USER_NAME, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvUploadProcessor.UserName = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_PASSWORD, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                lpCvUploadProcessor.Password = strPara;
                            }
                        }
                        else if (String.Compare(CvCommandAnalyzer.PARA_CMD_DATA_LOCATION, strPara, true) == 0)
                        {
                            if (i < (arrArgs.Length - 1))
                            {
                                strPara = TrimParameter(arrArgs[++i]);

                                Int32 nNewPara = 0;
                                if (String.IsNullOrEmpty(strPara) == false)
                                {
                                    Int32.TryParse(strPara, out nNewPara);
                                }

                                lpCvUploadProcessor.DataLocation = (DataLocations)nNewPara;
                            }
                        }
                    }
                    catch (System.Threading.ThreadAbortException lpThreadAbort)
                    {
                        throw lpThreadAbort;
                    }
                    catch (Exception lpException)
                    {
                        LoggerManager<CvLogger>.RecordMessage(lpException, null, "{39CA7DF1-EFFE-4160-BFC4-92C45A7ED05B}");
                    }
                }

                return lpCvUploadProcessor;
            }
            catch (System.Threading.ThreadAbortException lpThreadAbort)
            {
                throw lpThreadAbort;
            }
            catch (Exception lpException)
            {
                LoggerManager<CvLogger>.RecordMessage(lpException, null, "{2F713198-FAFA-4a65-8D2B-7D7F304C5466}");
                return null;
            }
        }

        /// <summary>
        /// Same option scan as the other builders but for upload settings and with no exception
        /// handler: an error here propagates to GetProcessor, which logs it and returns null.
        /// </summary>
        private AzureUploadProcessor GetAzureUploadProcessor()
        {
            AzureUploadProcessor lpAzureUploadProcessor = null;
            lpAzureUploadProcessor = new AzureUploadProcessor();
            for (int i = 0; i < arrArgs.Length; i++)
            {
                String strPara = null;
                strPara = TrimParameter(arrArgs[i]);

                if (String.Compare(CvCommandAnalyzer.PARA_CMD_SRC_FILE, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        // As elsewhere, the consumed value is taken verbatim after trimming, even
                        // if it looks like another option name.
                        strPara = TrimParameter(arrArgs[++i]);

                        lpAzureUploadProcessor.SourceFilePath = strPara;
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_SRC_FILE_CHECKSUM, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        strPara = TrimParameter(arrArgs[++i]);

                        lpAzureUploadProcessor.FileChecksum = strPara;
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_PIPE_CHANNEL, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        strPara = TrimParameter(arrArgs[++i]);

                        lpAzureUploadProcessor.NamedPipePath = strPara;
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_USER_NAME, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        strPara = TrimParameter(arrArgs[++i]);

                        lpAzureUploadProcessor.UserName = strPara;
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_PASSWORD, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        strPara = TrimParameter(arrArgs[++i]);

                        lpAzureUploadProcessor.Password = strPara;
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_DATA_LOCATION, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        strPara = TrimParameter(arrArgs[++i]);

                        // An empty value and a failed TryParse both leave 0, which is then cast;
                        // "-datalocation 2" gives (DataLocations)2 and "-datalocation x" gives
                        // (DataLocations)0, so unlike other numeric options the property is always
                        // assigned once a value follows.
                        Int32 nNewPara = 0;
                        if (String.IsNullOrEmpty(strPara) == false)
                        {
                            Int32.TryParse(strPara, out nNewPara);
                        }

                        lpAzureUploadProcessor.DataLocation = (DataLocations)nNewPara;
                    }
                }
            }

            return lpAzureUploadProcessor;
        }

        /// <summary>
        /// Builds the library conversion processor. Numbers here use Parse rather than TryParse, so
        /// one malformed value throws out of this method and makes GetProcessor return null.
        /// </summary>
        private LibraryVideoProcessor GetLibraryVideoProcessor()
        {
            LibraryVideoProcessor lpLibraryVideoProcessor = new LibraryVideoProcessor();

            for (int i = 0; i < arrArgs.Length; i++)
            {
                String strPara = null;
                strPara = TrimParameter(arrArgs[i]);

                if (String.Compare(CvCommandAnalyzer.PARA_CMD_DATABASE_FILE_PATH, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        lpLibraryVideoProcessor.DatabaseFilePath = TrimParameter(arrArgs[++i]);
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_BINARY_FOLDER_PATH, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        lpLibraryVideoProcessor.BinaryDataPath = TrimParameter(arrArgs[++i]);
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_VIDEO_PROFILE, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        lpLibraryVideoProcessor.ProfileFilePath = TrimParameter(arrArgs[++i]);
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_ASPECT_RATIO, strPara, true) == 0)
                {
                    // A value that isn't a valid number, such as "4:3", throws a FormatException
                    // that ends the whole lookup.
                    if (i < (arrArgs.Length - 1))
                    {
                        // Double.Parse uses the invariant culture, so "1.5" is read the same
                        // whatever the machine's decimal separator is.
                        lpLibraryVideoProcessor.AspectRatio = Double.Parse(TrimParameter(arrArgs[++i]), System.Globalization.CultureInfo.InvariantCulture);
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_VIDEO_ID, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        // Video ids arrive as one comma-separated argument; empty entries are
                        // dropped, so "3,,7," yields 3 and 7.
                        char[] arrSplitChar = new char[] { ',' };
                        String[] arrVideoIds = TrimParameter(arrArgs[++i]).Split(arrSplitChar, StringSplitOptions.RemoveEmptyEntries);

                        foreach (String strSingleVideoId in arrVideoIds)
                        {
                            // Ids are added, so repeated "-videoid" options accumulate rather than
                            // replace and duplicates are kept; Int32.Parse accepts surrounding
                            // whitespace as in "3, 7", but an entry like "x" throws and ends the
                            // lookup.
                            lpLibraryVideoProcessor.VideoIds.Add(Int32.Parse(strSingleVideoId));
                        }
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_FOLDER_ID, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        // A non-numeric or out-of-range folder id throws here and, through
                        // GetProcessor, yields null.
                        lpLibraryVideoProcessor.FolderId = Int32.Parse(TrimParameter(arrArgs[++i]));
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_FOLDER_PATH, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        lpLibraryVideoProcessor.FolderPath = TrimParameter(arrArgs[++i]);
                    }
                }
                else if (String.Compare(CvCommandAnalyzer.PARA_CMD_INCLUDE_SUBFOLDER, strPara, true) == 0)
                {
                    if (i < (arrArgs.Length - 1))
                    {
                        // The subfolder flag is read as an integer, so "1" or "0" is accepted but
                        // "true" throws.
                        lpLibraryVideoProcessor.IncludingSubfolders = Int32.Parse(TrimParameter(arrArgs[++i]));
                    }
                }
            }

            return lpLibraryVideoProcessor;
        }

        /// <summary>
        /// Normalises one argument for comparison or storage: null becomes an empty string, which
        /// matches no option, and leading and trailing double quotes and spaces are removed.
        /// </summary>
        private String TrimParameter(String lpStrPara)
        {
            char[] arrChar = new char[] { '"', ' ' };

            if (lpStrPara == null)
            {
                return String.Empty;
            }

            // Trim strips any mix of the two characters from both ends only: a quoted "C:\My
            // Videos\a.avi" followed by a space becomes C:\My Videos\a.avi with its inner space
            // kept, a value made only of quotes and spaces becomes empty, and tabs are not
            // removed.
            lpStrPara = lpStrPara.Trim(arrChar);

            return lpStrPara;
        }
    }
}

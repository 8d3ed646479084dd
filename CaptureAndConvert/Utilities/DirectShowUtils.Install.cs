// Renderer and codec checks the installer's custom actions (015 IsVMR9Supported, CaptureAndConvertInitialize) call by name.
using System;
using System.IO;
using Microsoft.Win32;

namespace CaptureAndConvert.Utilities
{
    public partial class DirectShowUtils
    {
        /// <summary>True when DirectShow has the Enhanced Video Renderer filter.</summary>
        public static bool IsEVRSupported()
        {
            return HasDirectShowFilter(Constants.EVR);
        }

        /// <summary>True when DirectShow has the Video Mixing Renderer 9 filter.</summary>
        public static bool IsVMR9Supported()
        {
            return HasDirectShowFilter("Video Mixing Renderer 9");
        }

        /// <summary>
        /// Registers the professional MP3 codec file under its name and description when the file is there and the
        /// registry names another one; false when the file is missing.
        /// </summary>
        public static bool CheckAndFixMp3EncoderRegistration(string filterPath)
        {
            if (!File.Exists(filterPath))
            {
                Logger.Log(string.Format("{0} is not installed.", filterPath));
                return false;
            }
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(Constants.mp3ACMWrapperSubKey))
            {
                if (key.GetValue(Constants.mp3ACMWrapperSubKeyStrName1) as string != Constants.mp3ACMWrapperSubKeyStrName2)
                {
                    Logger.Log(Messages.WrongMp3EncoderFileFoundInRegistry);
                    key.SetValue(Constants.mp3ACMWrapperSubKeyStrName1, Constants.mp3ACMWrapperSubKeyStrName2);
                }
            }
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(Constants.mp3ACMDescriptionSubKey))
            {
                key.SetValue(Constants.mp3ACMWrapperSubKeyStrName1, Constants.mp3DriverDescription);
            }
            return true;
        }

        /// <summary>True when DirectShow has the MainConcept MPEG splitter; throws the missing-component exception otherwise.</summary>
        public static bool IsMainconceptMPEGSplitterRegistered()
        {
            if (!HasDirectShowFilter(Constants.mainconceptMpegSplitter))
                HandleMissingComponentException(E_FAIL, "Could not find the MainConcept MPEG splitter.", Constants.mainconceptMpegSplitter);
            return true;
        }
    }
}

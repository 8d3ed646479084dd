using System;

namespace CaptureAndConvert.Utilities
{
    public partial class RegistryEditor
    {
        /// <summary>
        /// The MP3 output bitrate WriteMP3OutputBitrate stored (its number in decimal); 128 kbps
        /// when none is stored or it doesn't parse.
        /// </summary>
        public AudioBitrates ReadAudioOutputBitrate()
        {
            AudioBitrates retVal = AudioBitrates._128kbps;
            string str = ReadRaw(Constants.REG_MP3_OUTPUT_BITRATE) as string;
            int value;
            if (str != null && int.TryParse(str, out value) && Enum.IsDefined(typeof(AudioBitrates), value))
            {
                retVal = (AudioBitrates)value;
            }
            return retVal;
        }
    }
}

/*
 * Holds the settings for an encoder as plain fields with public get/set properties, alongside an
 * unmanaged IModuleConfig pointer and a disposed flag. The properties only store and return
 * values. None validates, clamps or forwards anything to pModuleConfig, so any int is accepted and
 * related settings are never checked against each other. Two mapping methods link the
 * H264EncoderRateControlMode enum to integer codes 0–3, and those codes to display names. Dispose
 * and Destroy both hand teardown to a Dispose(bool) overload with opposite arguments, and they
 * differ in when finalization is suppressed.
 */
using System;
using System.Xml.Serialization;

namespace CaptureAndConvert.Utilities
{
    public partial class AVCEncodingSettingMC : IDisposable
    {
        public const int propertyCount = 33;
        /// <summary>
        /// Disposal flag, false for a new instance.
        /// </summary>
        private bool isDisposed = false;
        /// <summary>
        /// Unsafe pointer to the module configuration interface; it starts null and no member shown
        /// here dereferences it.
        /// </summary>
        private unsafe IModuleConfig* pModuleConfig = null;

        private int preset = 0;
        /// <summary>
        /// Defaults to 1, unlike most enable-style fields in this class, which start at 0.
        /// </summary>
        private int setDefaultValue = 1;
        private int profile = 0;
        /// <summary>
        /// 0x64 is 100 in decimal.
        /// </summary>
        private int level = 0x64;
        private int sliceCount = 0;
        private int rateControlMode = 0;
        /// <summary>
        /// The default average 0x927c0 is 600000 and the default maximum 0x2dc6c0 is 3000000, so
        /// out of the box BitrateMAX is five times BitrateAVG.
        /// </summary>
        private int bitrateAVG = 0x927c0;
        private int bitrateMAX = 0x2dc6c0;
        /// <summary>
        /// 0x462CD8 is 4599000 in decimal.
        /// </summary>
        private int bufferSize = 0x462CD8;
        private int useHRD = 1;
        /// <summary>
        /// Minimum and maximum GOP length both default to 50; no property keeps GOPMinLength at or
        /// below GOPMaxLength.
        /// </summary>
        private int gopMaxLength = 50;
        private int gopMinLength = 50;
        private int maxBFrameCount = 0;
        private int scdEnabled = 0;
        private int gopIDRFrequency = 1;
        private int useBFrameRefrence = 0;
        private int pyramidCoding = 0;
        private int adaptiveBFrame = 0;
        private int useSampleAR = 0;
        private int autoSampleAR = 0;
        /// <summary>
        /// The aspect-ratio parts all default to 0, with UseSampleAR and both auto flags off.
        /// </summary>
        private int pictureAR_X = 0;
        private int pictureAR_Y = 0;
        private int autoPictureAR = 0;
        private int sampleAR_X = 0;
        private int sampleAR_Y = 0;
        private int fastInterDecision = 1;
        private int fastIntraDecision = 1;
        private int fixedInputFPS = 1;
        private int fixedOutputFPS = 1;
        /// <summary>
        /// Frame rates are doubles, so non-integer rates such as 29.97 can be stored; both default
        /// to 25, with their fixed flags at 1.
        /// </summary>
        private double inputFPS = 25;
        private double outputFPS = 25;        
        private int numberOfReferenceFrames = 1;
        private int setFPSInSPS = 0;
        private int setPicOrderInPPS = 0;
        private int setPicStructInSEI = 0;
        private int setTimeInSEI = 0;
        private int outputStreamType = 3;
        private int entropyMode = 0;

        /// <summary>
        /// Reassigns the two bookkeeping fields the same values their initializers already give, so
        /// every setting keeps its declared default.
        /// </summary>
        public unsafe AVCEncodingSettingMC()
        {
            this.isDisposed = false;
            this.pModuleConfig = null;
        }

        /// <summary>
        /// Turns a 0–3 rate-control code into a display name; for example RateControl's default 0
        /// gives BitRateMode_CBR. Any other code returns an error sentence instead of throwing, so
        /// a caller that shows the result cannot tell it apart from a name without checking the
        /// code first.
        /// </summary>
        public string GetEncoderRateControlModeDesc(int rcMode)
        {
            switch (rcMode)
            {
                case 0:
                    return "BitRateMode_CBR";
                case 1:
                    return "BitRateMode_CQT";
                case 2:
                    return "BitRateMode_VBR";
                case 3:
                    return "BitRateMode_TQM";
            }
            return "Unsupported encoder rate control value!";                
        }

        /// <summary>
        /// Produces the codes that GetEncoderRateControlModeDesc reads, so a round trip pairs
        /// ConstQ with CQT (1), VBR with VBR (2), CBR with CBR (0) and ABR with TQM (3). The case
        /// labels are not in numeric order, so adding a mode means checking both switches together.
        /// </summary>
        public int GetEncoderRateControlModeEnum(H264EncoderRateControlMode rcMode)
        {
            switch (rcMode)
            {
                case H264EncoderRateControlMode.ConstQ:
                    return 1;                    
                case H264EncoderRateControlMode.VBR:
                    return 2;                    
                case H264EncoderRateControlMode.CBR:
                    return 0;                    
                case H264EncoderRateControlMode.ABR:
                    return 3;                    
            }
            // Any value outside the four known modes is reported through the recorder error path,
            // and 0 is still returned so the caller gets a usable mode code.
            DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Unsupported encoder rate control enumeration value!");
            return 0;
        }

        /// <summary>
        /// Calls Dispose(true), then suppresses finalization, so once an explicit dispose has run
        /// the GC will not call a finalizer for this object. Because the method is virtual, a
        /// subclass can replace this whole sequence.
        /// </summary>
        public virtual void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Passed through unchecked, like every property below; defaults to 1.
        /// </summary>
        public int SetDefaultValue
        {
            get
            {
                return setDefaultValue;
            }
            set
            {
                setDefaultValue = value;
            }
        }

        public int Preset
        {
            get
            {
                return preset;
            }
            set
            {
                preset = value;
            }
        }

        public int Profile
        {
            get
            {
                return profile;
            }
            set
            {
                profile = value;
            }
        }

        public int Level
        {
            get
            {
                return level;
            }
            set
            {
                level = value;
            }
        }

        public int SliceCount
        {
            get
            {
                return sliceCount;
            }
            set
            {
                sliceCount = value;
            }
        }

        /// <summary>
        /// Stores a code in the same numbering the two mapping methods use, defaulting to 0. The
        /// setter accepts any int, including values that GetEncoderRateControlModeDesc reports as
        /// unsupported.
        /// </summary>
        public int RateControl
        {
            get
            {
                return rateControlMode;
            }
            set
            {
                rateControlMode = value;
            }

        }

        /// <summary>
        /// Nothing keeps the average at or below BitrateMAX.
        /// </summary>
        public int BitrateAVG
        {
            get
            {
                return bitrateAVG;
            }
            set
            {
                bitrateAVG = value;
            }

        }

        public int BitrateMAX
        {
            get
            {
                return bitrateMAX;
            }
            set
            {
                bitrateMAX = value;
            }

        }

        /// <summary>
        /// Stored independently of the bitrate pair; no check relates it to either value.
        /// </summary>
        public int BufferSize
        {
            get
            {
                return bufferSize;
            }
            set
            {
                bufferSize = value;
            }

        }

        public int UseHRD
        {
            get
            {
                return useHRD;
            }
            set
            {
                useHRD = value;
            }
        }

        public int GOPIDRFrequency
        {
            get
            {
                return gopIDRFrequency;
            }
            set
            {
                gopIDRFrequency = value;
            }
        }

        public int GOPMinLength
        {
            get
            {
                return gopMinLength;
            }
            set
            {
                gopMinLength = value;
            }
        }

        public int GOPMaxLength
        {
            get
            {
                return gopMaxLength;
            }
            set
            {
                gopMaxLength = value;
            }
        }

        public int MaxBFrameCount
        {
            get
            {
                return maxBFrameCount;
            }
            set
            {
                maxBFrameCount = value;
            }
        }

        public int SCDEnabled
        {
            get
            {
                return scdEnabled;
            }
            set
            {
                scdEnabled = value;
            }
        }

        /// <summary>
        /// Enable flags such as this are ints rather than bools, so values other than 0 and 1 are
        /// stored exactly as given.
        /// </summary>
        public int UseSampleAR
        {
            get
            {
                return useSampleAR;
            }
            set
            {
                useSampleAR = value;
            }
        }

        public int AutoPictureAR
        {
            get
            {
                return autoPictureAR;
            }
            set
            {
                autoPictureAR = value;
            }
        }

        /// <summary>
        /// The X and Y parts are set separately, so changing a ratio takes two assignments, and a 0
        /// in either part is accepted.
        /// </summary>
        public int PictureAR_X
        {
            get
            {
                return pictureAR_X;
            }

            set
            {
                pictureAR_X = value;
            }
        }

        public int PictureAR_Y
        {
            get
            {
                return pictureAR_Y;
            }

            set
            {
                pictureAR_Y = value;
            }
        }

        public int AutoSampleAR
        {
            get
            {
                return autoSampleAR;
            }
            set
            {
                autoSampleAR = value;
            }
        }

        public int SampleAR_X
        {
            get
            {
                return sampleAR_X;
            }
            set
            {
                sampleAR_X = value;
            }
        }

        public int SampleAR_Y
        {
            get
            {
                return sampleAR_Y;
            }
            set
            {
                sampleAR_Y = value;
            }
        }

        public int FastInterDecision
        {
            get
            {
                return fastInterDecision;
            }

            set
            {
                fastInterDecision = value;
            }
        }

        public int FastIntraDecision
        {
            get
            {
                return fastIntraDecision;
            }

            set
            {
                fastIntraDecision = value;
            }
        }

        public int UseBFrameRefrence
        {
            get
            {
                return useBFrameRefrence;
            }
            set
            {
                useBFrameRefrence = value;
            }
        }

        public int PyramidCoding
        {
            get
            {
                return pyramidCoding;
            }
            set
            {
                pyramidCoding = value;
            }
        }

        public int EntropyMode
        {
            get
            {
                return entropyMode;
            }
            set
            {
                entropyMode = value;
            }
        }

        /// <summary>
        /// Any count is accepted, including 0 or negative values.
        /// </summary>
        public int NumberOfReferenceFrames
        {
            get
            {
                return numberOfReferenceFrames;
            }
            set
            {
                numberOfReferenceFrames = value;
            }
        }

        public int SetFPSInSPS
        {
            get
            {
                return setFPSInSPS;
            }
            set
            {
                setFPSInSPS = value;
            }
        }

        public int SetPicOrderInPPS
        {
            get
            {
                return setPicOrderInPPS;
            }
            set
            {
                setPicOrderInPPS = value;
            }
        }

        public int SetPicStructInSEI
        {
            get
            {
                return setPicStructInSEI;
            }
            set
            {
                setPicStructInSEI = value;
            }
        }

        public int SetTimeInSEI
        {
            get
            {
                return setTimeInSEI;
            }

            set
            {
                setTimeInSEI = value;
            }
        }

        public int OutputStreamType
        {
            get
            {
                return outputStreamType;
            }
            set
            {
                outputStreamType = value;
            }
        }

        public int AdaptiveBFrame
        {
            get
            {
                return adaptiveBFrame;
            }
            set
            {
                adaptiveBFrame = value;
            }
        }

        public int FixedOutputFPS
        {
            get
            {
                return fixedOutputFPS;
            }
            set
            {
                fixedOutputFPS = value;
            }
        }

        /// <summary>
        /// Any double is accepted here, including 0 or negative rates.
        /// </summary>
        public double OutputFPS
        {
            get
            {
                return outputFPS;
            }
            set
            {
                outputFPS = value;
            }
        }

        public int FixedInputFPS
        {
            get
            {
                return fixedInputFPS;
            }
            set
            {
                fixedInputFPS = value;
            }
        }

        public double InputFPS
        {
            get
            {
                return inputFPS;
            }
            set
            {
                inputFPS = value;
            }
        }

        /// <summary>
        /// Suppresses finalization before calling Dispose(false), the reverse of the order in
        /// Dispose(). If Dispose(false) throws, finalization is already off. By the common
        /// dispose-pattern convention, the false argument means only unmanaged state is released.
        /// </summary>
        public void Destroy()
        {
            GC.SuppressFinalize(this);
            this.Dispose(false);
        }
    }


}

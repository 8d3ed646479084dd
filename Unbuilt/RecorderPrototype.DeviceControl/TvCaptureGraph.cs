/*
 * Extends the capture graph with optional TV reception. When enableTv is set, Build adds the tuner
 * and TV audio filters after the base graph is built, applies the tuner settings and connects the
 * filters. Channel, frequency and country settings are accepted only while TV is enabled. The TV
 * audio device name is written through a property and read back through a method.
 */
namespace RecorderPrototype.DeviceControl
{
    using System.Runtime.CompilerServices;

    public partial class TvCaptureGraph : CaptureGraph
    {
        private bool isDisposed;
        protected bool enableTv;
        protected string tvTunerDevice;
        protected string tvAudioDevice;
        protected unsafe IPin* pCrossbarVideoTunerPin;
        protected unsafe IPin* pCrossbarAudioTunerPin;
        protected int countryCode;
        protected int channel;
        protected int videoFrequency;
        protected int audioFrequency;
        protected int inputType;
        protected unsafe IBaseFilter* pTvAudio;
        protected unsafe IBaseFilter* pTvTuner;

        public override void Build()
        {
            // The base graph is built first so the TV filters join an existing graph. With
            // enableTv false, Build does nothing more.
            base.Build();
            if (this.enableTv)
            {
                this.AddTvTuner();
                this.AddTvAudio();
                // Settings are applied before the filters are connected.
                this.SetTvTunerSettings();
                this.ConnectTvFilters();
            }
        }

        protected void SetTvAudioSettings()
        {
        }

        public int Channel
        {
            get
            {
                return this.channel;
            }
            set
            {
                // With TV disabled, the new value is dropped without error, so reading Channel
                // returns the previous value. The frequency and country setters behave the same
                // way.
                if (this.enableTv)
                {
                    this.channel = value;
                }
            }
        }

        public int AudioFrequency
        {
            get
            {
                return this.audioFrequency;
            }
            set
            {
                if (this.enableTv)
                {
                    this.audioFrequency = value;
                }
            }
        }

        public int VideoFrequency
        {
            get
            {
                return this.videoFrequency;
            }
            set
            {
                if (this.enableTv)
                {
                    this.videoFrequency = value;
                }
            }
        }

        public int CountryCode
        {
            get
            {
                return this.countryCode;
            }
            set
            {
                if (this.enableTv)
                {
                    this.countryCode = value;
                }
            }
        }

        public string TvTunerDevice
        {
            get
            {
                return this.tvTunerDevice;
            }
            set
            {
                this.tvTunerDevice = value;
            }
        }

        public string TvAudioDevice
        {
            set
            {
                this.tvAudioDevice = value;
            }
        }

        [SpecialName]
        public string get_TvAudioDevice(string d)
        {
            // Reads back the name written through TvAudioDevice.
            return this.tvAudioDevice;
        }
    }
}

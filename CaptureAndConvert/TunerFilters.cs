using System;

namespace CaptureAndConvert
{
    /// <summary>
    /// Friendly names of the BDA tuner (device) filters the BDA source lists in Constants are built from.
    /// </summary>
    public static class TUNER_FILTERS
    {
        public const string NetworkProvider = "Microsoft DVBT Network Provider";
        public const string HAUPPAUGE_HVR_1300 = "Hauppauge WinTV HVR-1300 DVB-T Tuner";
        public const string HAUPPAUGE_HVR_1700 = "Hauppauge WinTV HVR-1700 DVB-T Tuner";
        public const string HAUPPAUGE_HVR_1975 = "Hauppauge WinTV HVR-1975 DVB-T Tuner";
        public const string HAUPPAUGE_HVR_2200 = "Hauppauge WinTV HVR-2200 DVB-T Tuner";
        public const string HAUPPAUGE_HVR_2205 = "Hauppauge WinTV HVR-2205 DVB-T Tuner";
        public const string HAUPPAUGE_NOVA_TD_500 = "Hauppauge WinTV NOVA-TD-500 DVB-T Tuner";
        public const string HAUPPAUGE_QUAD_HD = "Hauppauge WinTV QuadHD DVB-T Tuner";
        public const string TBS_6205_DVBT_T2_TUNER_1 = "TBS 6205 DVBT/T2 Tuner 1";
        public const string TBS_6280_DVBT_T2_TUNER_1 = "TBS 6280 DVBT/T2 Tuner 1";
        public const string TBS_6285_DVBT_T2_TUNER_1 = "TBS 6285 DVBT/T2 Tuner 1";
        public const string TBS_6904_DVBS_S2_TUNER_1 = "TBS 6904 DVBS/S2 Tuner 1";
        public const string BGT_3620_DVBT_T2_TUNER_1 = "BGT 3620 DVBT/T2 Tuner 1";
        public const string AudioScience_ASI_8821 = "AudioScience ASI8821";
    }

    /// <summary>
    /// Friendly names of the transport-stream capture filters that follow each tuner filter.
    /// </summary>
    public static class TS2_TUNER_FILTERS
    {
        public const string TS2_HAUPPAUGE_DVBF1 = "Hauppauge WinTV DVB-T TS Capture";
        public const string TS2_HAUPPAUGE_TUNER = "Hauppauge WinTV TS Capture";
        public const string TS2_TBS_QBOXT2_DVBT_TUNER = "TBS QBOXT2 DVBT TS Capture";
        public const string TS2_TBS_6904_DVBS_S2_TUNER = "TBS 6904 DVBS/S2 TS Capture";
        public const string TS2_BGT_3620_DVBT_TUNER = "BGT 3620 DVBT TS Capture";
    }

    /// <summary>
    /// Friendly name of the DAB network provider that follows the AudioScience tuner filter.
    /// </summary>
    public static class DAB_TUNER_FILTERS
    {
        public const string NETWORK_PROVIDER = "AudioScience DAB Network Provider";
    }

    /// <summary>
    /// The video output pin of a hardware capture filter that the preview renderer connects to.
    /// </summary>
    public enum HWVideoOutputs
    {
        DeviceVideo = 0,
        PvrPin = 1
    }

    /// <summary>
    /// The capture input type handed to the capture filter.
    /// </summary>
    public enum CaptureInputType
    {
        AnalogueTV = 0
    }
}

/*
 * Names tuner and audio capture hardware models with implicit values from zero, so inserting a
 * model shifts every later number, including Other.
 */
namespace CaptureAndConvert
{
    public enum CV_TUNER
    {
        SONIFEX_RADCAP,
        AUDIO_SCIENCE_ASI8821,
        WINTV_HVR_1300,
        WINTV_HVR_1700,
        WINTV_HVR_2200,
        WINTV_HVR_2205,
        WINTV_QUAD_HD,
        WINTV_NOVA_T_500,
        WINTV_NOVA_TD_500,
        WINTV_Colossus,
        WINTV_Colossus2,
        WINTV_HVR_1975,
        TBS_6205,
        TBS_6285,
        TBS_6280,
        TBS_6904,
        BGT_3620,
        ElvaRiaRecorder,
        Other
    }
}

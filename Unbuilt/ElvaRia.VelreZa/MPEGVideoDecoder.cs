#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// enum types indicate which decoder are using to playback 
    /// mpeg file 
    /// </summary>
    public enum MPEGVideoDecoder
    {
        Elecard_3_4,

        Elecard_3_4_Video_Scaler,

        Elecard_4_1, 

        /// <summary>
        /// Member values follow declaration order, so Elecard_3_4 is 0.
        /// </summary>
        MS_MPEG_NATIVE
    }
}

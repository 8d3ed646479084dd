namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// The last member is a count of settings, not a setting, and must stay last.
    /// </summary>
    public enum CV_WMS_BUFFER_SETTING
    {
        CV_WMS_BUFFER_SETTING_UNSPECIFIED, // Use this setting to not set buffer window
        CV_WMS_BUFFER_SETTING_MINIMIZE_STARTUP_LATENCY, // Use this setting to minimize player start-up latency
        CV_WMS_BUFFER_SETTING_MINIMIZE_PROPAGATION_LATENCY, // Use this setting to minimize player propagation latency
        /// <summary>
        /// Equals the number of settings before it, here 3.
        /// </summary>
        CV_WMS_NUM_BUFFER_SETTING
    }

    /// <summary>
    /// Receives a status code as an int.
    /// </summary>
    public delegate void GetWMCompressStatusDelegate(int p0);
    public delegate void GetWMCompressProgressDelegate(double p0);
}

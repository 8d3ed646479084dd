#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// signal delegate to inform the application about events of different types.
    /// the applicatiuon will also specify the method getting invoked.
    /// </summary>
    public delegate void OnCVEditPlayerEvent(int eventCode, int param1, int param2);
}

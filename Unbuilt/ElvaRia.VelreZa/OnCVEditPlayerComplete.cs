#region Using directives


#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// signal delegate to inform the application that is playing completed.
    /// the application will also specify the method that gets invoked.
    /// </summary>
    public delegate void OnCVEditPlayerComplete();
}

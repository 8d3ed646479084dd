#region Using directives

using System;

#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// signal delegate to inform that a player failed before, while or after
    /// it was accessed.
    /// </summary>
    public delegate void OnCVEditPlayerFailure(Exception re);
}

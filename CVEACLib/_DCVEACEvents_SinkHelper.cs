/*
 * Declares the sink helper for _DCVEACEvents; only this assembly can create one, and its public
 * cookie starts at zero.
 */
namespace CVEACLib
{
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _DCVEACEvents_SinkHelper : _DCVEACEvents
    {
        public int m_dwCookie;
        
        internal _DCVEACEvents_SinkHelper()
        {
            m_dwCookie = 0;
        }
    }
}

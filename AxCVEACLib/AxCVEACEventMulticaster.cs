/*
 * Keeps the AxCVEAC given to its constructor in a CVEACLib._DCVEACEvents subtype.
 */
namespace AxCVEACLib
{
    public class AxCVEACEventMulticaster : CVEACLib._DCVEACEvents
    {
		AxCVEAC parent;

		public AxCVEACEventMulticaster(AxCVEAC parent) 
		{ 
			this.parent = parent; 
		}
    }
}

using RecorderPrototype.DirectShowFilters;

namespace RecorderPrototype.DeviceControl
{
	/// <summary>
	/// Summary description for GraphState.
	/// </summary>
	public enum GraphState
	{
		Disposed=6,
		Complete=5,
		Running=4,
		Modifying=3,
		ReadyAndWaiting=2,
		Building=1,
		Init=0,
		Error=7,
	}
}

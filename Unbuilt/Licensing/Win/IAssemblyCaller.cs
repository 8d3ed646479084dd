/*
 * Contract for any type that can report an Assembly through GetCallingAssembly.
 */
namespace Licensing.Win {
	internal interface IAssemblyCaller {
		System.Reflection.Assembly GetCallingAssembly();

	}
}

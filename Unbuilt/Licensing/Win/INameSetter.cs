/*
 * Contract that accepts a package name string through a single SetName method.
 */
namespace Licensing.Win {
	internal interface INameSetter {
		void SetName(string packageName);

	}
}

/*
 * Contract that exposes a name string through a single parameterless GetName method.
 */
namespace Licensing.Win {
	internal interface INamed {
		string GetName();

	}
}

/*
 * Eight internal resource kinds, numbered zero through seven in declaration order.
 */
namespace Licensing.Win {
	internal enum ResourceKind {
		Kind0,
		Kind1,
		Kind2,
		Kind3,
		Kind4,
		Kind5,
		Kind6,
		Kind7,
	}
}

/*
 * Six internal kinds, numbered zero through five in declaration order.
 */
namespace C1.C1Pdf {
	internal enum ElementKind {
		Item0,
		Item1,
		Item2,
		Item3,
		Item4,
		Item5,
	}
}

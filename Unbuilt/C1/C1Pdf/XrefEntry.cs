/*
 * Holds one object id with a 64-bit offset, both set by the constructor.
 */
namespace C1.C1Pdf {
	internal class XrefEntry {
		internal int Id;
		internal long Offset;

		internal XrefEntry(int id, long offset) {
			this.Offset = offset;
			this.Id = id;
		}
	}
}

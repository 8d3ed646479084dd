/*
 * Untyped ArrayList of XrefEntry items tied to one document, with a separate EntryCount that Clear
 * also resets to zero.
 */
using System.Collections;
using System.Resources;

namespace C1.C1Pdf {
	internal class XrefTable : ArrayList {
		internal C1PdfDocumentBase Document;
		internal int EntryCount;

		internal XrefTable(C1PdfDocumentBase doc)
			: base() {
			this.Document = doc;
		}

		public override void Clear() {
			base.Clear();
			this.EntryCount = 0;
		}

		/// <summary>
		/// The getter casts each slot to XrefEntry, so every stored item must be one; Entry names
		/// the indexer for other languages.
		/// </summary>
		[System.Runtime.CompilerServices.IndexerName("Entry")]
		public new XrefEntry this[int index] {
			get { return (XrefEntry)base[index]; }
			set { base[index] = value; }
		}
	}
}

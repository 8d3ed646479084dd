/*
 * Public choice among four icons, Paperclip, PushPin, Tag and Graph, valued 0 to 3.
 */
namespace C1.C1Pdf {
	public enum AttachmentIconEnum {
		Paperclip,
		PushPin,
		Tag,
		Graph
	}
}

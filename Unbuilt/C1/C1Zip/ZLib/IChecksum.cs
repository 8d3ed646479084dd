/*
 * Contract for updating a running long checksum from a byte buffer, a length and a flag.
 */
namespace C1.C1Zip.ZLib {
	internal interface IChecksum {
		long UpdateChecksum(long checksum, byte[] data, int length, int flag);

	}
}

/*
 * Unsafe callback that receives a byte buffer as a pointer plus a length.
 */
namespace CaptureAndConvert.VelreZa
{
    public unsafe delegate void GetTheAnswerDelegate(byte* pBuffer, int BufferLen);
}

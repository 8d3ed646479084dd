using System;

namespace MellaLix.DESConverter
{
	#region delegates
	/// <summary>
	/// The handler receives the event code with its two parameters unchanged.
	/// </summary>
	public delegate void DShowEventHandler(int eventCode, int param1, int param2);
	public delegate void ConvertCompleteEventHandler();
	/// <summary>
	/// The parameters match one asynchronous run: files, target clip name and compressor.
	/// </summary>
	public delegate void AyncDelegate(string[] FileCollection, string targetClipName,
		SupportedCompressors videoCompressor);
	public delegate void FailureHanlder(ApplicationException aex);
	#endregion


}

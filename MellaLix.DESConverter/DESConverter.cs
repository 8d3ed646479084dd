/*
 * Declares a delegate taking a file list, a target clip name and a compressor.
 */
using System;

namespace MellaLix.DESConverter
{
	#region delegates
	public delegate void AsyncDelegate(string[] FileCollection, string targetClipName,
		SupportedCompressors videoCompressor);
	#endregion


}

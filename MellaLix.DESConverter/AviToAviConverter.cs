using System;
using System.Diagnostics;

namespace MellaLix.DESConverter
{
	/// <summary>
	/// AviToAviConverter converts everything into Avi-format media file.
	/// </summary>
	public partial class AviToAviConverter : VideoConverter
	{		
		private bool				disposed;

		public AviToAviConverter(ClipEntry[] srcClipEntries, string targetClipName, SupportedCompressors videoCompressor, ConvertPath convertPath)
			: base(srcClipEntries, targetClipName, videoCompressor, convertPath)
		{
		}
		#region IDisposable Implementation
		/// <summary> 
		/// Clean up any resources being used.
		/// Must not use ref counted class for this function.
		/// </summary>
		
		/// This destructor will be called during a GC cycle
		~AviToAviConverter()
		{
			// Do not re-create Dispose clean-up code here.
			// Calling Dispose(false) is optimal in terms of
			// readability and maintainability.
			Dispose(false);
		}

		/// <summary>
		/// The base Dispose sits in finally so base cleanup still runs if tracing throws.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				Trace.WriteLine("Start to dispose AviToAviConverter...");		
				try
				{
					if(disposing)
					{
						Trace.WriteLine("");
					}
				} 
				finally
				{
					// Call to the base class
					base.Dispose(disposing);	
				}
			}
			// The flag is set outside the check, so a repeated call skips the cleanup but writes
			// the trace message again.
			this.disposed = true;
			Trace.WriteLine("AviToAviConverter is successfully disposed.");
		}
		
		public override void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion	

		unsafe protected override void BuildTimelineRenderingSection(
			ICaptureGraphBuilder2 *spBuilder,
			IGraphBuilder *spGraph,
			ref string targetFileName
		)
		{
			// The base rendering section is used unchanged. The name is passed by ref, so any
			// change the base makes reaches the caller.
			base.BuildTimelineRenderingSection(spBuilder, spGraph, ref targetFileName);
		}

	}
}

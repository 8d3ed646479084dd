/*
 * Subclass of NovaTD500DvbtCaptureGraph whose disposal runs the base disposal once, then marks the
 * graph Disposed and drops the device's DVRLog reference.
 */
namespace CaptureAndConvert.Graphs
{
	public class NovaTD500DvbtCaptureGraphNZ : NovaTD500DvbtCaptureGraph
	{
		private bool isDisposed;

		public NovaTD500DvbtCaptureGraphNZ (CaptureDevice device): base(device)
		{
			isDisposed = false;
		}

		protected override void Dispose (bool disposing)
		{   
            Log("Start to dispose NovaTD500DvbtCaptureGraphNZ...");

			if (!this.isDisposed)
			{
				try 
				{
				}
				finally
				{
					base.Dispose(disposing);
				}																			
			}

			// These steps run on every call, including repeated calls after isDisposed is set.
			isDisposed = true;
			this.graphState = GraphState.Disposed;
            Log("NovaTD500DvbtCaptureGraphNZ is disposed");

            CaptureDevice tmpDevice = captureDevice;

            if (tmpDevice.DVRLog != null)
            {
                tmpDevice.DVRLog = null;
            }
		}
	}
}

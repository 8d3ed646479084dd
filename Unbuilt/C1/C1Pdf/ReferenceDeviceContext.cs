using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.InteropServices;

namespace C1.C1Pdf {
	/// <summary>
	/// Holds an information context used as a layout reference, created on the first access of
	/// DeviceContext or Resolution.
	/// </summary>
	internal class ReferenceDeviceContext : IDisposable {
		private const int LOGPIXELSX = 88; // Logical pixels/inch in X
		private const int LOGPIXELSY = 90; // Logical pixels/inch in Y

		public ReferenceDeviceContext(bool tryPrinter) {
			this.tryPrinter = tryPrinter;
		}

		public IntPtr DeviceContext {
			get {
				if (this.hdc == IntPtr.Zero) {
					CreateDeviceContext();
				}
				return this.hdc;
			}
		}

		public PointF Resolution {
			get {
				if (this.hdc == IntPtr.Zero) {
					CreateDeviceContext();
				}
				return this.resolution;
			}
		}

		public void Dispose() {
			if (this.hdc != IntPtr.Zero) {
				DeleteDC(this.hdc);
				this.hdc = IntPtr.Zero;
				// After Dispose, the next DeviceContext or Resolution access creates a fresh
				// handle.
				this.resolution = Point.Empty;
				hdcCount--;
			}
		}

		private void CreateDeviceContext() {

			// try a high-resolution printer first
			if (tryPrinter) {
				// Printer lookup errors are swallowed so the display fallback below still runs.
				try {
					FindPrinterDeviceContext();
				} catch {
					// some Virtual PC printers break the code...
				}
			}

			// default to the display if all else fails
			if (this.hdc == IntPtr.Zero) {
				// Used when no printer qualifies or tryPrinter is false.
				this.hdc = CreateIC("DISPLAY", null, IntPtr.Zero, IntPtr.Zero);
				this.resolution.X = GetDeviceCaps(hdc, LOGPIXELSX);
				this.resolution.Y = GetDeviceCaps(hdc, LOGPIXELSY);
			}

			// if everything failed, this will be nice and illuminating...
			if (this.hdc == IntPtr.Zero) {
				throw new ApplicationException("Failed to create reference hDC.");
			}

			// keep count of how many hDCs we have...
			hdcCount++;
		}

		// code to find a high-res printer device and use it as a reference hDC
		private void FindPrinterDeviceContext() {
			PrinterSettings settings = new PrinterSettings();
			foreach (string printer in PrinterSettings.InstalledPrinters) {
				settings.PrinterName = printer;
				if (!settings.IsValid)
					continue;
				PrinterResolution pr = settings.DefaultPageSettings.PrinterResolution;
				// Only square resolutions of at least 300 dpi qualify, e.g. 600x600.
				if (pr.X == pr.Y && pr.X >= 300) {
					hdc = CreateIC("WINSPOOL", printer, IntPtr.Zero, IntPtr.Zero);
					resolution.X = GetDeviceCaps(hdc, LOGPIXELSX);
					resolution.Y = GetDeviceCaps(hdc, LOGPIXELSY);
					// The driver's reported resolution must match the printer's default setting;
					// otherwise the context is deleted and the search continues.
					if (resolution.X == pr.X) {
						break;
					} else {
						DeleteDC(hdc);
						hdc = IntPtr.Zero;
						resolution = Point.Empty;
					}
				}
			}
		}

		#region ** native stuff to access raw printer capabilities

		[DllImport("gdi32.dll", EntryPoint = "CreateIC")]
		static extern IntPtr CreateIC(string driver, string device, IntPtr output, IntPtr initData);

		[DllImport("gdi32.dll", EntryPoint = "DeleteDC")]
		static extern IntPtr DeleteDC(IntPtr hdc);

		[DllImport("gdi32.dll", EntryPoint = "GetDeviceCaps")]
		static extern int GetDeviceCaps(IntPtr hdc, int index);

		#endregion

		#region ** fields

		private IntPtr hdc;
		private PointF resolution;
		private bool tryPrinter;
		static int hdcCount = 0; // count of hDCs, all should get disposed

		#endregion "fields"
	}
}

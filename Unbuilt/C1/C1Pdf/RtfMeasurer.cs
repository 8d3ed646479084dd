using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace C1.C1Pdf {
	// rich text box used to measure and render RTF on a reference device
	internal class RtfMeasurer : RichTextBox {
		#region ** constructor

		public RtfMeasurer()
			: base() {
		}

		protected override void Dispose(bool disposing) {
			base.Dispose(disposing);
			// The base control is disposed first, then the reference handle this instance created
			// is released.
			referenceDc.Dispose();
		}

		#endregion

		#region ** static

		[StructLayout(LayoutKind.Sequential)]
		private struct RtfRect {
			internal int Left;
			internal int Top;
			internal int Right;
			internal int Bottom;
		};

		[StructLayout(LayoutKind.Sequential)]
		private struct FormatRange {
			internal IntPtr Hdc;
			internal IntPtr HdcTarget;
			internal RtfRect Bounds;
			internal RtfRect PageBounds;
			internal int CharRangeStart;
			internal int CharRangeEnd;
		};

		[DllImport("USER32.DLL", EntryPoint = "SendMessage", CharSet = CharSet.Auto)]
		static extern int SendFormatRange(IntPtr hWnd, int Msg, int wParam, ref FormatRange rf);

		[DllImport("USER32.DLL", EntryPoint = "SendMessage", CharSet = CharSet.Auto)]
		static extern int SendMessage(IntPtr hWnd, int Msg, int wParam, int lParam);

		private const int WM_USER = 1024;
		private const int WS_EX_TRANSPARENT = 0x00000020;
		private const int EM_FORMATRANGE = WM_USER + 57;
		private const int EM_SETTYPOGRAPHYOPTIONS = WM_USER + 202;
		private const int TO_ADVANCEDTYPOGRAPHY = 1;

		/// <summary>
		/// Converts a string to RTF starting from 'text'. The formatting (ie font, color)
		/// is taken from 'font' and 'brush'.
		/// </summary>
		public static RtfMeasurer CreateFromText(string text, Font font, Brush brush) {
			RtfMeasurer robj = new RtfMeasurer();
			if (C1.C1Pdf.C1PdfDocumentBase.ip(text))
				text = EscapeText(text);
			//
			if (text.StartsWith(@"{\rtf1")) {
				robj.Rtf = text;
			} else {
				robj.Clear();
				if (brush is SolidBrush) {
					robj.ForeColor = ((SolidBrush)brush).Color;
				}
				if (font != null) {
					robj.Font = font;
				}
				// A placeholder is typed and selected so the generated RTF carries the font and
				// color; swapping it out puts the text inside that formatting.
				robj.Text = "<X>";
				robj.SelectAll();
				robj.SelectedRtf = robj.SelectedRtf.Replace("<X>", text);
			}
			return robj;
		}

		/// <summary>
		/// Returns the height in inches required to output the current RTF at a given width.
		/// </summary>
		internal float MeasureHeight(float width) {
			RectangleF rc = RectangleF.Empty;
			rc.Width = width;
			rc.Height = MeasureText(referenceDc.DeviceContext, rc, true);
			return rc.Height;
		}


		/// <summary>
		/// Gets an EMF with rich text formatted with a given size (in inches).
		/// </summary>
		internal Metafile CreateMetafile(SizeF size) {
			// create EMF
			Metafile emf = null;
			RectangleF rc = new RectangleF(PointF.Empty, size);
			// The metafile is bound to the same reference device used by MeasureHeight, so drawn
			// layout matches measured layout.
			emf = new Metafile(referenceDc.DeviceContext, rc, MetafileFrameUnit.Point, EmfType.EmfOnly);
			Graphics g;
			using (g = Graphics.FromImage(emf)) {
				IntPtr hdc = g.GetHdc();
				// This pass draws into the metafile, so the returned height is ignored.
				MeasureText(hdc, rc, false);
				g.ReleaseHdc(hdc);
			}

			// return EMF
			return emf;
		}

		/// <summary>
		/// Uses EM_FORMATRANGE to format range and/or measure RTF on a given HDC.
		/// </summary>
		internal float MeasureText(IntPtr hdc, RectangleF rc, bool measureOnly) {

			// convert rect from inches to TWIPS 
			rc.X *= 20;
			// Each value is scaled by 20 for the control, e.g. a width of 72 becomes 1440; the
			// height is divided back by 20 at the end.
			rc.Y *= 20;
			rc.Width *= 20;
			rc.Height *= 20;

			// set up struct for measuring
			FormatRange fr;
			fr = new FormatRange();
			fr.Hdc = fr.HdcTarget = hdc;
			fr.Bounds.Left = (int)rc.X;
			fr.Bounds.Top = (int)rc.Y;
			fr.Bounds.Right = (int)rc.Right;
			// When only measuring, the bottom is set far below any likely content so the whole
			// text is laid out; 720000 is 36000 after dividing by 20.
			fr.Bounds.Bottom = measureOnly
				? 720000 /* some arbitrarily large value */
				: (int)rc.Bottom;
			fr.PageBounds = fr.Bounds;
			fr.CharRangeStart = 0;
			// Start 0 and end -1 select the entire text.
			fr.CharRangeEnd = -1;

			// format and return height
			float f = FormatText(ref fr, measureOnly);

			// return height in inches
			return f / 20f;
		}

		// rewrite characters above ASCII 126 as RTF unicode escape sequences.
		private static string EscapeText(string rtf) {
			if (!C1PdfDocumentBase.ip(rtf)) return rtf;

			bool justHadEscape = false;
			StringBuilder sb = new StringBuilder();
			for (int i = 0; i < rtf.Length; i++) {
				int theOne = rtf[i];
				if (theOne > 126) {
					// A lone backslash just written serves as the escape's own backslash, so only
					// "u233?" is appended.
					if (justHadEscape) {
						sb.AppendFormat("u{0}?", theOne);
						justHadEscape = false;
					} else {
						sb.AppendFormat(@"\u{0}?", theOne);
					}
				} else {
					sb.Append((char)theOne);
					// A backslash arms the flag only when it is not itself escaped, so a doubled
					// backslash leaves it off.
					justHadEscape = ((ushort)theOne == 92 && !justHadEscape);
				}
			}
			return sb.ToString();
		}
		#endregion

		#region ** event handlers

		protected override CreateParams CreateParams {
			get {
				CreateParams cp = base.CreateParams;
				cp.ExStyle |= WS_EX_TRANSPARENT;
				return cp;
			}
		}

		protected override void OnHandleCreated(EventArgs e) {
			// Sent once a window handle exists, since the message needs one.
			SendMessage(this.Handle, EM_SETTYPOGRAPHYOPTIONS, TO_ADVANCEDTYPOGRAPHY, 1);
			base.OnHandleCreated(e);
		}

		#endregion

		#region ** utilities

		// measure or render rich text
		private int FormatText(ref FormatRange fr, bool measureOnly) {

			// measure first
			int wParam = measureOnly ? 0 : 1;
			// wParam 0 only measures; 1 also draws to fr.Hdc.
			SendFormatRange(this.Handle, EM_FORMATRANGE, wParam, ref fr);

			// let RichTextBox know we're done
			SendMessage(this.Handle, EM_FORMATRANGE, 0, 0);

			// this is how tall the content was in TWIPS
			int cy = fr.Bounds.Bottom - fr.Bounds.Top;
			return cy;
		}

		#endregion

		#region ** fields

		/// <summary>
		/// Created with tryPrinter true, so layout uses a high-resolution printer when a suitable
		/// one is found.
		/// </summary>
		ReferenceDeviceContext referenceDc = new ReferenceDeviceContext(true);

		#endregion
	}
}

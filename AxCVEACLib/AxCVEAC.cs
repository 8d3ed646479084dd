/*
 * Hosts a COM ActiveX control on a Windows Form by deriving from AxHost and passing each property
 * and method call straight to the control's dispatch interface. AxHost calls AttachInterfaces to
 * store the live control object in ocx, CreateSink to connect an event multicaster through a
 * connection point, and DetachSink to break that connection. Every public member checks ocx first
 * and throws InvalidActiveXStateException if the control is not attached. Arguments and return
 * values are passed through unchanged.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Windows.Forms;
namespace AxCVEACLib
{
	/// <summary>
	/// This class wraps the CVEAC ActiveX control allowing it to be hosted 
	/// on a Windows Form.  It exposes the methods and properties
	/// of the control in a manner which follows common .NET conventions.
	/// </summary>
	[DesignTimeVisibleAttribute(true)]
	[System.Windows.Forms.AxHost.ClsidAttribute("{ad0082f8-43ab-4e40-970e-b0ae9541784a}")]
	public class AxCVEAC : System.Windows.Forms.AxHost
	{
		/// <summary>
		/// Live interface of the hosted control, set only by AttachInterfaces; while it is null,
		/// every property and method below throws instead of calling the control.
		/// </summary>
		private CVEACLib._DCVEAC           ocx = null;

		/// <summary>
		/// Receives the control's COM events; CreateSink creates it with a reference back to this
		/// host.
		/// </summary>
		private AxCVEACEventMulticaster    eventMulticaster = null;
		/// <summary>
		/// Handle for the event connection made in CreateSink, kept so that DetachSink can
		/// disconnect the same connection.
		/// </summary>
		private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;


		#region Constructor

			/// <summary>
			/// The CLSID given to AxHost is the same one in the ClsidAttribute above, so the base
			/// class creates that COM class.
			/// </summary>
			public AxCVEAC() : base("ad0082f8-43ab-4e40-970e-b0ae9541784a")
			{
				// Registers AboutBox with AxHost so the host's about-box request reaches the
				// control; that call needs ocx, so it throws before the control is attached.
				SetAboutBoxDelegate(new AboutBoxDelegate(AboutBox));
			}

		#endregion


		#region Properties 

			/// <summary>
			/// Hidden keeps the designer from writing this value into generated form code, because
			/// reading it at design time could throw if the control is not attached.
			/// </summary>
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			[DispId(2)]
			public virtual short Circleoffset
			{
				get{
					// The exception names the member and the access kind, so a getter failure is
					// reported as a property get.
					if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Circleoffset", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				  return ocx.Circleoffset;}
				// The setter makes the same check but reports PropertySet, so callers can tell a
				// failed write from a failed read.
				set{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Circleoffset", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                    ocx.Circleoffset = value;}
			}
		#endregion


		#region Methods

			public virtual void SetErrorCode()
			{
				// This and every method below follow one pattern: check that the control is
				// attached, then call the matching member on ocx.
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetErrorCode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				ocx.SetErrorCode();
			}


			/// <summary>
			/// Boolean results come from the control as they are; this wrapper adds no meaning to
			/// true or false.
			/// </summary>
			public virtual bool MonitorCapturingState()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("MonitorCapturingState", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.MonitorCapturingState();
			}


			public virtual bool ShowSyncProp()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ShowSyncProp", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.ShowSyncProp();
			}


			public virtual bool DisplayWMProfileProp()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DisplayWMProfileProp", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.DisplayWMProfileProp();
			}


			/// <summary>
			/// The unsigned value is forwarded without any range check here; the control alone
			/// decides which values it accepts.
			/// </summary>
			public virtual bool Put_TVChannel(uint chnnelNumber)
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Put_TVChannel", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.Put_TVChannel(chnnelNumber);
			}


			public virtual bool IsCOMLibBuilt()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("IsCOMLibBuilt", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.IsCOMLibBuilt();
			}


			/// <summary>
			/// Only forwards the call; ocx is not cleared, so members stay callable afterwards as
			/// far as this class is concerned.
			/// </summary>
			public virtual void CloseCOMLib()
			{
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CloseCOMLib", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				ocx.CloseCOMLib();
			}


			public virtual bool SwitchCaptureMode(int captureIndex)
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SwitchCaptureMode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.SwitchCaptureMode(captureIndex);
			}


			public virtual bool ShowTVTunerProperty()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ShowTVTunerProperty", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.ShowTVTunerProperty();
			}


			public virtual bool DisplayVideoCodecConfProp()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DisplayVideoCodecConfProp", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.DisplayVideoCodecConfProp();
			}


			public virtual bool UnMuteLineIn()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("UnMuteLineIn", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.UnMuteLineIn();
			}


			public virtual bool MuteLineIn()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("MuteLineIn", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.MuteLineIn();
			}


			/// <summary>
			/// The string goes to the control unchecked, including null or empty values.
			/// </summary>
			public virtual bool EnableVideoFormat(string videoFormat)
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EnableVideoFormat", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.EnableVideoFormat(videoFormat);
			}


			public virtual string GetVideoFormat()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetVideoFormat", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.GetVideoFormat();
			}


			public virtual bool EnableVideoCodec(string vCodecName)
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EnableVideoCodec", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.EnableVideoCodec(vCodecName);
			}


			public virtual string GetVideoCodec()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetVideoCodec", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.GetVideoCodec();
			}


			public virtual bool EnableAudioInput(string aName)
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EnableAudioInput", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.EnableAudioInput(aName);
			}


			public virtual string GetAudioInput()
			{
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetAudioInput", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.GetAudioInput();
			}


			/// <summary>
			/// Like CloseCOMLib, this leaves ocx and the event connection in place; only AxHost's
			/// own teardown calls DetachSink.
			/// </summary>
			public virtual void AppClose()
			{
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AppClose", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				ocx.AppClose();
			}


			/// <summary>
			/// Needs an attached control like every other member, so it cannot run before
			/// AttachInterfaces has set ocx.
			/// </summary>
			public virtual bool AppInit()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AppInit", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.AppInit();
			}


			public virtual bool IsCaptureStarted()
			{
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("IsCaptureStarted", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.IsCaptureStarted();
			}


			public virtual bool SetupCaptureDevice()
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetupCaptureDevice", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.SetupCaptureDevice();
			}


			/// <summary>
			/// Returns a string rather than a status flag; its content is whatever the control
			/// returns.
			/// </summary>
			public virtual string StopCapture()
			{
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StopCapture", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.StopCapture();
			}


			/// <summary>
			/// The path is passed on as given, with no check here that it exists or is valid.
			/// </summary>
			public virtual bool StartCapture(string filePath)
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartCapture", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.StartCapture(filePath);
			}


			/// <summary>
			/// The flag is forwarded unchanged and the control builds the returned string.
			/// </summary>
			public virtual string GetCaptureInfo(bool fAllStats)
			{if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetCaptureInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.GetCaptureInfo(fAllStats);
			}


			public virtual bool StopPreview()
			{
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StopPreview", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.StopPreview();
			}


			public virtual bool StartPreview()
			{
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartPreview", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				return ocx.StartPreview();
			}


			public virtual void CtlRefresh()
			{
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlRefresh", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				// Named CtlRefresh so it does not clash with the inherited Control.Refresh, which
				// repaints the host window rather than calling the control.
				ocx.Refresh();
			}


			public virtual void AboutBox()
			{
				// Reached through the delegate registered in the constructor as well as by direct
				// calls.
				if (ocx==null) throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AboutBox", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
				ocx.AboutBox();
			}

		#endregion


		/// <summary>
		/// Uses ocx as the event source, so it relies on AttachInterfaces having run; if ocx is
		/// null or has no such connection point, the exception is swallowed and events are not
		/// delivered.
		/// </summary>
		protected override void CreateSink()
		{
			try
			{
				eventMulticaster = new AxCVEACEventMulticaster(this);
				// Connects the multicaster to the control's _DCVEACEvents connection point; the
				// returned cookie is the only handle for undoing this.
				cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(CVEACLib._DCVEACEvents));
			}
			catch(Exception)
			{
			}
		}

		/// <summary>
		/// Undoes CreateSink when AxHost releases the control.
		/// </summary>
		protected override void DetachSink()
		{
			try
			{
				// If CreateSink never set cookie, this throws and the empty catch absorbs it, so
				// teardown goes on.
				cookie.Disconnect();
			}
			catch(Exception)
			{
			}
		}

		/// <summary>
		/// AxHost calls this once the underlying COM object exists.
		/// </summary>
		protected override void AttachInterfaces()
		{
			try
			{
				// A failed cast leaves ocx null, and then every public member throws
				// InvalidActiveXStateException.
				ocx = (CVEACLib._DCVEAC)GetOcx();
			}
			catch(Exception)
			{
			}
		}
	}
}

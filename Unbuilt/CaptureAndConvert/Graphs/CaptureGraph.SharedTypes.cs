/*
 * Declares the graph callback delegates, the sample grabber callback interface and the GraphState
 * values, and the constructor through which a CaptureGraph hands its device to Graph.
 */
using System;
using System.Runtime.InteropServices;
using DirectShowLib;
using CaptureAndConvert.Utilities;
using osDetector = CaptureAndConvert.Utilities.OperatingSystemDetector;

namespace CaptureAndConvert.Graphs
{
	public delegate void AsyncDelegate();
	public delegate void DeviceFindDelegate(short countryCode);
	/// <summary>
	/// The Guid and IUnknown interface type let this interface be passed to COM. PreserveSig makes
	/// each method return its HRESULT as an int instead of throwing.
	/// </summary>
	[Guid("0579154A-2B53-4994-B0D0-E773148EFF85"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface  ISampleGrabberCB
	{
		[PreserveSig]
		int SampleCB(Double SampleTime, IMediaSample pSample);

		[PreserveSig]
		int BufferCB(Double SampleTime, IntPtr pBuffer, int BufferLen);
	}
	public delegate void DeviceFindDelegate2(short countryCode, short tunerInstance);
	/// <summary>
	/// Members without an initialiser count on from the one before: Running is 3 and Error is 7.
	/// After CaptureGraphBuilt=11 come ConvertGraphBuilt 12 through Capturing 15, so no two members
	/// share a value.
	/// </summary>
	public enum GraphState 
	{ 
		Init=0, 
		Building=1, 
		ReadyAndWaiting=2, 
		Running, 
		Aborting, 
		Complete, 
		Disposed, 
		Error,  
		PreviewGraphBuilt=10,
		ScanningDigitalTv=9,
		ScanningAnalogueTv=8,
		CaptureGraphBuilt=11,
		ConvertGraphBuilt,
		digitalTVScanGraphBuilt,
		analogueTVScanGraphBuilt,
		Capturing
	};
	public delegate void OnComplete();
	public delegate void OnEvent(int eventCode, int param1, int param2);
	public delegate void OnFailure(ApplicationException re);

	public partial class CaptureGraph : Graph
	{
		public CaptureGraph(CaptureDevice device) : base(device)
		{
		}
	} // End of class
}

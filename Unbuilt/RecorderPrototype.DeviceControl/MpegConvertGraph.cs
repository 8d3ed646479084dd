/*
 * Declares the MPEG side of the conversion graph. It holds a table of demultiplexer, video decoder
 * and audio decoder name triples, native pointers for the graph's filters and control interfaces,
 * and writer settings. InitFilters runs InitMux and then InitDivx. Pause always throws.
 */
using System;
using System.Diagnostics;
using DirectX.Capture;
using DirectShowLib;
using RecorderPrototype.DirectShowFilters;

namespace RecorderPrototype.DeviceControl
{
	/// <summary>
	/// Groups the three filter names that have to be used together to split and decode one MPEG-2
	/// stream.
	/// </summary>
	public struct Mpeg2Filters
	{
		public string Demultiplexer;
		public string VideoDecoder;
		public string AudioDecoder;
		public Mpeg2Filters(string demux, string viddec, string auddec)
		{
			Demultiplexer = demux;
			VideoDecoder = viddec;
			AudioDecoder = auddec;
		}
	}

	public partial class MpegConvertGraph : ConvertGraph
	{
		/// <summary>
		/// Five name triples. Every entry after the first shares the same demultiplexer name and
		/// differs only in its decoders.
		/// </summary>
		static Mpeg2Filters[] mpeg2FilterCollection = new Mpeg2Filters[5] 
		{ 
			new Mpeg2Filters("Moonlight-Elecard MPEG2 Demultiplexer", "Moonlight-Elecard MPEG2 Video Decoder", "Moonlight Odio Dekoda"),
			new Mpeg2Filters("MPEG-2 Splitter", "InterVideo NonCSS Video Decoder for Hauppauge", "InterVideo NonCSS Audio Decoder for Hauppauge"),
			new Mpeg2Filters("MPEG-2 Splitter", "Dvico MPEG2 Video Decoder", "Dvico MP2 Audio Decoder"),
			new Mpeg2Filters("MPEG-2 Splitter", "InterVideo Video Decoder", "InterVideo Audio Decoder"),
			new Mpeg2Filters("MPEG-2 Splitter", "CyberLink Video/SP Decoder", "CyberLink Audio Decoder"),
		};
	
		bool isDisposed = false;

		/// <summary>
		/// With isMpeg2 at false and divxVersion at 0 by default, InitDivx traces nothing unless
		/// they are set elsewhere.
		/// </summary>
		bool isMpeg2 = false;
		int divxVersion;

		/*
			The interleaving mode of how frames are written to the file.
			
		*/
		protected int interleavingMode;
		
		public int InterleaveMode
		{
			get{return interleavingMode;}
			set{
				interleavingMode = value;
			}
		}
		
		/// <summary>
		/// Stored as the int value of AviMuxMasterStream, with audio as the default master stream.
		/// </summary>
		protected int masterStream = (int)AviMuxMasterStream.Audio;

		public virtual void InitFilters()
		{
			InitMux();
			InitDivx();
		}

		/// Necessary COM interfaces that must not be released during execution of
		/// the main program. These interfaces will be released during clean up.
		
		protected IntPtr		pFileSource = IntPtr.Zero;
		/// <summary>
		/// Every pointer starts at IntPtr.Zero, which marks it as not yet acquired.
		/// </summary>
		protected IntPtr		pDemux = IntPtr.Zero;
		protected IntPtr		pVideoDecoder = IntPtr.Zero;
		protected IntPtr		pAudioDecoder = IntPtr.Zero;
		protected IntPtr		pDivx = IntPtr.Zero;
		protected IntPtr		pMp3 = IntPtr.Zero;
		protected IntPtr		pMux = IntPtr.Zero;
		protected IntPtr		pFileWriter = IntPtr.Zero;
		
		protected IntPtr	pIMediaEvent = IntPtr.Zero;
		protected IntPtr pIFileSink = IntPtr.Zero;
		protected IntPtr	pIMediaSeeking = IntPtr.Zero;

		protected IntPtr pIMediaWriting = IntPtr.Zero;					// Used to control the file writer part of the graph.


		
		/// <summary>
		/// Pausing is not offered for conversion; any call throws a RecorderException.
		/// </summary>
		public override void Pause()
		{
			throw new RecorderException(unchecked((int)0x80004005), "Not implemented");
		}			



		protected void InitDivx()
		{
			// For example, divxVersion 6 with isMpeg2 true writes the warning, while 5 does not.
			// This only traces and changes no setting.
			if(divxVersion >= 6 && isMpeg2)
			{
				Trace.WriteLine("The DivX 6.0 codec is being used on a MPEG2 file. DivX 6.0 should be set to high-def profile.");
			}
		} 
		

	}
}

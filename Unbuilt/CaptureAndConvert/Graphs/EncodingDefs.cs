/*
 * Enumerations selecting the video and audio encoding, the stream kind for an infinite tee, the
 * recording container, what to do with teletext and the subtitle form. Each member has an explicit
 * value starting from zero.
 */
using System.Runtime.CompilerServices;
using DirectShowLib;
using DirectShowLib.Dvd;
using CaptureAndConvert.Utilities;
using Microsoft;

namespace CaptureAndConvert.Graphs
{
	public enum VideoEncodingType 
	{ 
		mpeg2	= 0x00,
		h264	= 0x01
	};
	public enum AudioEncodingType 
	{ 
		mpeg1	= 0x00, 
		mpeg2	= 0x01, 
		ac3		= 0x02, 
		aac		= 0x03
	};
	public enum InfiniteTeeType 
	{
		video		= 0x00, 
		audio		= 0x01, 
		ac3			= 0x02, 
		subtitle	= 0x03, 
		ts			= 0x04
	};
	public enum DTTRecordFormat
	{
		dvrms		= 0x00, 
		ts			= 0x01,
		tsRTIndex	= 0x02
	};
	public enum DVBTTeletextAction 
	{ 
		none			= 0x00, 
		decode			= 0x01, 
		dump			= 0x02, 
		decodeAndDump	= 0x03
	};
	public enum DVBSubtitleFormat 
	{ 
		teletext	= 0x00, 
		bitmap		= 0x01, 
		none		= 0x02
	};
}

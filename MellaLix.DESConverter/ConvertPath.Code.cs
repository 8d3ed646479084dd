using System;

namespace MellaLix.DESConverter
{
	public partial class ConvertPath
	{
		/// <summary>
		/// The code of a matched path: no audio with the MP4 or DivX compressor (from RGB24 AVI
		/// video), or Windows Media audio and video to DivX AVI.
		/// </summary>
		private void SetConvertPathCode()
		{
			bool noAudio = this.srcClipAudioStreamSubtype == "NULL";
			if (noAudio && this.compressor == (int)SupportedCompressors.MP4 && this.targetClipExtName == SupportedTargetFileExtNames.names[0])
				this.convertPathCode = SupportedConvertPathCode.AVI_NULL_MP4_MP4;
			else if (noAudio && this.compressor == (int)SupportedCompressors.DivX && this.targetClipExtName == SupportedTargetFileExtNames.names[1])
				this.convertPathCode = SupportedConvertPathCode.AVI_NULL_DIVX_AVI;
			else if (!noAudio && this.compressor == (int)SupportedCompressors.DivX && this.targetClipExtName == SupportedTargetFileExtNames.names[1])
				this.convertPathCode = SupportedConvertPathCode.WMV_WMA_DIVX_AVI;
			else
				this.convertPathCode = SupportedConvertPathCode.InvalidCode;
		}
	}
}

using System;
using System.Collections;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace MellaLix.DESConverter
{
    /// <summary>
    /// Find the convert path of supplied source clips
    /// </summary>
    public class VideoConverterFind: System.IDisposable
    {
        
        private String []		srcClipNames;				// source video clip filenames
        private String			targetClipName;             // target video clip filename
        private SupportedCompressors videoCompressor;          // target video compressor
        private ConvertPath		currentConvertPath;			// current video convert path
        private ArrayList		srcClipEntries;				// "ClipEntry" object list
        private bool			disposed;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="srcClipNames">array of source clip filenames</param>
        /// <param name="targetClipName">target clip filename</param>
        /// <param name="videoCompressor">video compressor for target clip</param>
        public VideoConverterFind(String []srcClipNames,
                                    String targetClipName,
                                    SupportedCompressors videoCompressor)
        {
	        // The array is stored, not copied, so later changes by the caller show up here.
	        this.srcClipNames = srcClipNames;
	        this.targetClipName = targetClipName;
	        this.videoCompressor = videoCompressor;

	        // Starts empty. Only ValidateSourceClip adds entries.
	        this.srcClipEntries = new ArrayList();
        }

        /// <summary>
        /// Get the array of ClipEntry objects
        /// </summary>
        /// <returns></returns>
        public ClipEntry []GetSrcClipEntries()
        {
	        // Builds a new array on each call, but the ClipEntry objects are shared with this
	        // instance and are disposed with it.
	        return (ClipEntry[])this.srcClipEntries.ToArray(typeof(ClipEntry));
        }

        public ConvertPath GetConvertPath()
        {
	        return this.currentConvertPath;
        }

        /// <summary>
        /// Checks the source clips and finds the convert path from the first kept clip's streams
        /// to the target compressor and extension. False with msg set when a clip is refused, no
        /// clip is kept or the path is not supported.
        /// </summary>
        public unsafe bool FindConvertPath(ref String msg)
        {
	        bool sameVideoSubType = false;
	        bool sameAudioSubType = false;
	        if (!ValidateSourceClip(this.srcClipNames, ref msg, &sameVideoSubType, &sameAudioSubType))
		        return false;
	        if (this.srcClipEntries.Count == 0)
	        {
		        msg = VideoConverterMessages.SourceClipContainsNoStream;
		        return false;
	        }
	        ClipEntry first = (ClipEntry)this.srcClipEntries[0];
	        if (ConvertPath.supportedConvertPaths == null)
		        ConvertPath.GetSupportedConvertPaths();
	        this.currentConvertPath = new ConvertPath(first.GetVideoStreamSubtype().ToString(),
	                                                  first.ContainsAudioStream() ? first.GetAudioStreamSubtype().ToString() : "NULL",
	                                                  (int)this.videoCompressor,
	                                                  System.IO.Path.GetExtension(this.targetClipName).ToLower());
	        this.currentConvertPath.CreateConvertPath();
	        if (!this.currentConvertPath.IsCurrentConvertPathSupported())
	        {
		        msg = VideoConverterMessages.UnsupportedConvertPath;
		        return false;
	        }
	        this.currentConvertPath.SetUseSmartRecompression(sameVideoSubType);
	        return true;
        }

        /// <summary>
        /// Entries are disposed only when disposing is true. The list is then cleared, so a second
        /// call disposes nothing. The disposed flag is set on both paths.
        /// </summary>
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
	        String methodName = VideoConverterUtility.Instance().GetMethodInvokerName();

	        if (!this.disposed)
	        {
		        Trace.WriteLine("Start to dispose VideoConverterFind...");

		        if (disposing)
		        {
			        if (this.srcClipEntries != null)
			        {
				        for( int i=0; i < this.srcClipEntries.Count; i ++)
				        {
					        ClipEntry item = null;
					        try
					        {
						        item = this.srcClipEntries[i] as ClipEntry;
					        }
					        catch( ArgumentOutOfRangeException ex )
					        {
						        throw new ApplicationException("", ex);
					        }
					        if( item != null )
					        {
						        item.Dispose();
					        }
				        }

				        this.srcClipEntries.Clear();
			        }
		        }
	        }

	        this.disposed = true;
	        Trace.WriteLine("VideoConverterFind is successfully diposed.");
        }

        public virtual void Dispose()
        {
	        Dispose(true);
	        GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Returns false with msg set as soon as a non-AVI clip has an unsupported video or audio
        /// subtype. Entries added before that stay in the list, and the two flags are left
        /// unwritten. Otherwise it returns true with msg null. An empty array returns true, sets
        /// both flags true and adds nothing. Both pointers must point to writable bools.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private unsafe bool ValidateSourceClip(String []srcClipNames, 
                                                ref String msg, 
                                                bool* areAllClipsHaveSameVideoSubType, 
                                                bool* areAllClipsHaveSameAudioSubType)
        {
	        String methodName = VideoConverterUtility.Instance().GetMethodInvokerName();
	        msg = null;

	        ClipEntry item;
	        bool videoSubTypeOK = true;
	        bool audioSubTypeOK = true;
	        Guid srcVideoSubType = new Guid();
	        Guid srcAudioSubType = new Guid();

	        for( int i=0; i< srcClipNames.Length; i++)
	        {
		        item = new ClipEntry(srcClipNames[i]);

		        int hr;
		        // Test if clip can be rendered
		        hr = item.CanRenderSourceFile();
		        // Render results are only traced and never fail validation, so checking continues
		        // after any HRESULT.
		        if( hr == 0)
		        {
			        Trace.WriteLine(String.Format("{0} Clip '{1}' is successfully rendered", methodName, item.GetClipName()));
		        }
		        else if( hr == unchecked((int)0x8004022F) ||
			        hr == unchecked((int)0x80040240) ||
			        hr == unchecked((int)0x80040265) )
		        {
			        Trace.WriteLine(String.Format("{0}: Could not play clip '{1}' ", methodName, item.GetClipName()));
		        }
		        else if(  hr == unchecked((int)0x80040217))
		      	{
			        Trace.WriteLine(String.Format("{0}: Could not play clip '{1}', some filters are missing ", methodName, item.GetClipName()));
		        }
		        // Failed to render the audio stream in the source file
		        else if( hr == 262744 /*SDEERR_NOAUDIOSTREAM*/ )
		        {
			        Trace.WriteLine(String.Format("{0}: Could not render audio stream in clip '{1}' ", methodName, item.GetClipName()));
		        }
		        // Failed to render the video stream in the source file
		        else if( hr == 262743 /*SDEERR_NOVIDEOSTREAM*/ )
		        {
			        Trace.WriteLine(String.Format("{0}: Could not render video stream in clip '{1}' ", methodName, item.GetClipName()));
		        }

		        // First get the media type of the clip.
		        item.SetClipProperty();

		        // Test if the clip is a AVI clip.
		        // Note: If a AVI clip contains unsupported video format, it can still
		        // be shown on preview window.
		        item.SetIsAviFile();

		        // The first clip's subtypes are the reference for every later clip, even when that
		        // clip has fewer than two streams and is not kept.
		        if( i ==0 ) 
		        {
		            srcVideoSubType = item.GetVideoStreamSubtype();
			        srcAudioSubType = item.GetAudioStreamSubtype();
		        }

		        // Investigate if the source file is in a convertible status, that is:
		        // 1. It has no unsupported video and audio stream
		        // 2. If the source file is AVI file, its can be reencoded if there is
		        //    no support for the video formats inside AVI file, this can be 
		        //    determined by GetIsAviFile() method

		        bool isAviFile = item.GetIsAviFile();
		        // Only non-AVI clips must have supported subtypes. AVI clips pass this step
		        // whatever their streams contain.
		        if( isAviFile == false )
		        {
			        // Check video stream
			        if( item.ContainsVideoStream() == true )
			        {
				        Guid srcVideoStreamSubtype;
				        srcVideoStreamSubtype = item.GetVideoStreamSubtype();

				        // Test if the video sub type is supported
				        if( !IsVideoStreamSubTypeSupported(srcVideoStreamSubtype) )
				        {
					        {
						        msg = String.Format("{0}: Clip {1} contains unsupported video stream", methodName, item.GetClipName());
						        Trace.WriteLine(msg);
						        return false;
					        }
				        }
			        }

			        // Check audio stream
			        if( item.ContainsAudioStream() == true)
			        {
				        Guid srcAudioStreamSubtype;
				        srcAudioStreamSubtype = item.GetAudioStreamSubtype();

				        if( !IsAudioStreamSubTypeSupported( srcAudioStreamSubtype ) )
				        {
					        {
						        msg =  String.Format("{0}: Clip {1} contains unsupported audio stream", methodName, item.GetClipName());
						        Trace.WriteLine(msg);
						        return false;
					        }
				        }
			        }
		        }

		        // Only clips with two or more streams are compared and kept. Clips with zero or
		        // one stream are left out of srcClipEntries without failing validation.
		        if( item.GetNumberOfStream() >= 2 )
		        {
			        // Check if the subtype of video stream in clips is the same
			        if( item.GetVideoStreamSubtype() != srcVideoSubType)
			        {
				        videoSubTypeOK = false;
			        }

			        // Check the subtype of avi stream in clips is the same
			        if( item.GetAudioStreamSubtype() != srcAudioSubType)
			        {
				        audioSubTypeOK = false;
			        }

			        // Now the source file can be represented by this ClipEntry object, add it to the list
			        this.srcClipEntries.Add(item);
		        }

	        } // end for( ...)

	        *areAllClipsHaveSameVideoSubType = videoSubTypeOK;
	        *areAllClipsHaveSameAudioSubType = audioSubTypeOK;

	        return true;
        }

        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private bool IsVideoStreamSubTypeSupported(Guid videoStreamSubtype)
        {
	        // Linear search by Guid value. An empty table makes every subtype unsupported.
	        for( int i=0; i < SupportedVideoSubtypeGuids.guids.Length; i++)
	        {
		        if( videoStreamSubtype == SupportedVideoSubtypeGuids.guids[i] )
		        {
			        return true;
		        }
	        }

	        return false;
        }

        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private bool IsAudioStreamSubTypeSupported(Guid audioStreamSubtype)
        {
	        // Same rule as the video check, applied to the audio table.
	        for( int i=0; i < SupportedAudioSubtypeGuids.guids.Length; i++)
	        {
		        if( audioStreamSubtype == SupportedAudioSubtypeGuids.guids[i] )
		        {
			        return true;
		        }
	        }

	        return false;
        }
    }
}

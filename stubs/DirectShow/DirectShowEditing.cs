// Stand-in for DirectShow Editing Services (qedit.h: IAMTimeline and its groups and tracks, IRenderEngine,
// IMediaDet), ICaptureGraphBuilder2 (strmif.h) and the COM apartment calls (ole32 CoInitialize /
// CoUninitialize) as the C++/CLI code of the DES converter names them. The timeline and render engine
// only type the pointers the converter holds; no media is rendered here.
using System;

public interface IAMTimeline { }
public interface IAMTimelineGroup { }
public interface IAMTimelineTrack { }
public interface IRenderEngine { }
public interface IMediaDet { }
public interface ICaptureGraphBuilder2 { }

/// <summary>
/// Stands in for ole32's CoInitialize / CoUninitialize: S_OK for the first call on a thread,
/// S_FALSE when the thread is already initialised, as COM answers.
/// </summary>
public static class DShowGlobals
{
    [ThreadStatic]
    private static int initCount;

    public static int CoInitialize(IntPtr reserved)
    {
        return initCount++ == 0 ? 0 : 1;
    }

    public static void CoUninitialize()
    {
        if (initCount > 0) initCount--;
    }
}

namespace DirectShowLib
{
    /// <summary>Stands in for uuids.h MEDIATYPE_Video / MEDIATYPE_Audio (DirectShowLib.MediaType).</summary>
    public static class MediaType
    {
        public static readonly Guid Video = new Guid("73646976-0000-0010-8000-00AA00389B71");
        public static readonly Guid Audio = new Guid("73647561-0000-0010-8000-00AA00389B71");
    }

    /// <summary>
    /// Stands in for the qedit MediaDet object (IMediaDet). It opens the file it is given but parses
    /// no media, so it reports no output streams.
    /// </summary>
    public class MediaDet
    {
        private string fileName;

        public int put_Filename(string name)
        {
            if (!System.IO.File.Exists(name)) return unchecked((int)0x80070002);
            fileName = name;
            return 0;
        }

        public string Filename { get { return fileName; } }

        public int OutputStreams { get { return 0; } }

        public int put_CurrentStream(int index)
        {
            return index < OutputStreams ? 0 : unchecked((int)0x80070057);
        }

        public Guid StreamType { get { return Guid.Empty; } }

        public Guid StreamSubtype { get { return Guid.Empty; } }

        public double StreamLength { get { return 0; } }

        public double FrameRate { get { return 0; } }
    }
}

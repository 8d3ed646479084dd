// Stand-in for DirectShowLib (the managed DirectShow interop library): only the types and members
// CaptureAndConvert names. DirectShow itself is a Windows host that can't run here; these carry the
// well-known DirectShow GUIDs so the code that names categories and subtypes gets the real values.
using System;

namespace DirectShowLib
{
    /// <summary>Stands in for DirectShowLib.DsGuid: a Guid wrapper that converts both ways.</summary>
    public class DsGuid
    {
        private Guid guid;

        public DsGuid(Guid g) { guid = g; }

        public static implicit operator Guid(DsGuid g) { return g.guid; }

        public static implicit operator DsGuid(Guid g) { return new DsGuid(g); }

        public override string ToString() { return guid.ToString("B").ToUpperInvariant(); }
    }

    /// <summary>Stands in for DirectShowLib.FilterCategory (DirectShow filter category CLSIDs).</summary>
    public static class FilterCategory
    {
        public static readonly Guid LegacyAmFilterCategory = new Guid("083863F1-70DE-11d0-BD40-00A0C911CE86");
        /// <summary>"DirectShow Filters" is the friendly name of the legacy filter category.</summary>
        public static readonly Guid DirectShowFilters = LegacyAmFilterCategory;
        public static readonly Guid AMKSVideo = new Guid("6994AD05-93EF-11D0-A3CC-00A0C9223196");
        public static readonly Guid AMKSAudio = new Guid("6994AD04-93EF-11D0-A3CC-00A0C9223196");
        public static readonly Guid AMKSVBI = new Guid("07DAD660-22F1-11D1-A9F4-00C04FBBDE8F");
        public static readonly Guid AMKSTVTuner = new Guid("A799A800-A46D-11D0-A18C-00A02401DCD4");
        public static readonly Guid AMKSMultiplexer = new Guid("7A5DE1D3-01A1-452C-B481-4FA2B96271E8");
        public static readonly Guid AM_KSCATEGORY_CROSSBAR = new Guid("A799A801-A46D-11D0-A18C-00A02401DCD4");
        public static readonly Guid CLSID_VideoInputDeviceCategory = new Guid("860BB310-5D01-11d0-BD3B-00A0C911CE86");
        public static readonly Guid BDASourceFiltersCategory = new Guid("71985F48-1CA1-11D3-9CC8-00C04F7971E0");
        public static readonly Guid AudioRendererCategory = new Guid("E0F158E1-CB04-11D0-BD4E-00A0C911CE86");
    }

    /// <summary>Stands in for DirectShowLib.MediaSubType.</summary>
    public static class MediaSubType
    {
        public static readonly Guid RGB24 = new Guid("E436EB7D-524F-11CE-9F53-0020AF0BA770");
    }

    /// <summary>Stands in for DirectShowLib.TunerInputType (AMTunerInput), plus the tuner input the capture graphs select.</summary>
    public enum TunerInputType
    {
        Cable = 0,
        Antenna = 1,
        Tuner = 2
    }

    /// <summary>Stands in for DirectShowLib.BDA.ITuneRequest (the code reaches it through DirectShowLib).</summary>
    public interface ITuneRequest
    {
    }

    /// <summary>Stands in for DirectShowLib.BDA.ITuningSpace.</summary>
    public interface ITuningSpace
    {
    }
}

namespace DirectShowLib
{
    /// <summary>Stands in for DirectShowLib.DsError (AMGetErrorText of quartz.dll).</summary>
    public static class DsError
    {
        public static string GetErrorText(int hr)
        {
            switch (hr)
            {
                case 0: return "The operation completed successfully.";
                case unchecked((int)0x80004005): return "Unspecified error.";
                case unchecked((int)0x80004001): return "Not implemented.";
                case unchecked((int)0x80070057): return "The parameter is incorrect.";
                case unchecked((int)0x80070002): return "The system cannot find the file specified.";
                case unchecked((int)0x80040200): return "An invalid media type was specified.";
                case unchecked((int)0x80040217): return "No combination of intermediate filters could be found to make the connection.";
                default: return string.Format("Unknown error 0x{0:X8}.", hr);
            }
        }
    }
}

namespace DirectShowLib
{
    /// <summary>
    /// Stands in for DirectShowLib.DsDevice, the system device enumerator. No capture, tuner or
    /// renderer device is installed on this machine, so every category is empty.
    /// </summary>
    public class DsDevice
    {
        public DsDevice(string name, string devicePath)
        {
            Name = name;
            DevicePath = devicePath;
        }

        public string Name { get; private set; }

        public string DevicePath { get; private set; }

        public static DsDevice[] GetDevicesOfCat(Guid filterCategory)
        {
            return new DsDevice[0];
        }
    }
}

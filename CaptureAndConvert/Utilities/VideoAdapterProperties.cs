/*
 * Enumerates display adapter property names that mirror the WMI Win32_VideoController class named
 * in the comment on CreationClassName. Members carry no explicit values, so each is numbered by
 * position: AcceleratorCapabilities is 0, and VideoProcessor, the last, is 58. Inserting a member
 * shifts the value of every member after it, and renaming one changes the text that ToString
 * returns.
 */
namespace CaptureAndConvert.Utilities
{
    public enum VideoAdapterProperties
    {
        #region

        AcceleratorCapabilities,
        AdapterCompatibility,

        AdapterDACType,
        AdapterRAM,

        Availability,
        CapabilityDescriptions,
        Caption,

        ColorTableEntries,
        ConfigManagerErrorCode,
        ConfigManagerUserConfig,
        CreationClassName, //Win32_VideoController

        CurrentBitsPerPixel,
        CurrentHorizontalResolution,
        CurrentNumberOfColors,
        CurrentNumberOfColumns,

        CurrentNumberOfRows,
        CurrentRefreshRate,
        CurrentScanMode,
        CurrentVerticalResolution,

        Description,
        DeviceID,
        DeviceSpecificPens,
        DitherType,

        /// <summary>
        /// DriverDate is 23 and DriverVersion is 24. Only the names, not these numbers, correspond
        /// to the WMI properties.
        /// </summary>
        DriverDate,
        DriverVersion,

        ErrorCleared,
        ErrorDescription,
        ICMIntent,
        ICMMethod,

        InfFilename,
        InfSection,

        InstallDate,
        InstalledDisplayDrivers,

        LastErrorCode,
        MaxMemorySupported,
        MaxNumberControlled,

        MaxRefreshRate,
        MinRefreshRate,

        Monochrome,
        Name,

        NumberOfColorPlanes,
        NumberOfVideoPages,

        PNPDeviceID,
        PowerManagementCapabilities,
        PowerManagementSupported,
        ProtocolSupported,

        ReservedSystemPaletteEntries,
        SpecificationVersion,

        Status,
        StatusInfo,

        SystemCreationClassName,
        SystemName,
        SystemPaletteEntries,
        TimeOfLastReset,

        VideoArchitecture,
        VideoMemoryType,
        VideoMode,
        VideoModeDescription,
        VideoProcessor
        #endregion
    }
}

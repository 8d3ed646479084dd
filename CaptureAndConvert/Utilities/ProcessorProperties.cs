/*
 * Enumerates processor property names, most of which mirror properties of the WMI Win32_Processor
 * class. Members have no explicit values, so each is numbered by position, from AddressWidth at 0.
 * A member's name is its only link to such a property, so renaming one changes the text that
 * ToString returns.
 */
using System;

namespace CaptureAndConvert.Utilities
{
    using System;
    using System.Runtime.InteropServices;


    public enum ProcessorProperties
    {
        #region

        AddressWidth, //64-bit -> 64
        Architecture,
        Availability,

        Caption,
        ConfigManagerErrorCode,

        ConfigManagerUserConfig,
        CpuStatus,

        CreationClassName,
        CurrentClockSpeed,
        CurrentVoltage,
        DataWidth,

        Description,
        DeviceID,
        ErrorCleared,
        ErrorDescription,

        ExtClock,
        Family,
        InstallDate,
        L2CacheSize,

        L2CacheSpeed,
        L3CacheSize,
        L3CacheSpeed,
        LastErrorCode,

        Level,
        LoadPercentage,
        Manufacturer,
        MaxClockSpeed,

        Name,

        NumberOfCores,

        NumberOfLogicalProcessors,
        OtherFamilyDescription,
        PNPDeviceID,
        PowerManagementCapabilities,

        PowerManagementSupported,
        ProcessorId,

        ProcessorType,
        Revision,
        Role,

        SocketDesignation,

        Status,
        StatusInfo,
        Stepping,

        SystemCreationClassName,
        SystemName,

        UniqueId,
        UpgradeMethod,

        Version,
        VoltageCaps,

        /// <summary>
        /// NumberOfProcessors, placed last, takes the value 48. Adding new members after it leaves
        /// the earlier numbers unchanged.
        /// </summary>
        NumberOfProcessors

        #endregion
    }
}

/*
 * Enumerates operating system property names that mirror properties of the WMI
 * Win32_OperatingSystem class; two members note the WMI class their name refers to. No member has
 * an explicit value, so each takes its position from zero, starting with BootDevice at 0. A
 * member's name is its only link to such a property, so renaming one changes the text that
 * ToString returns. Inserting a member anywhere but at the end shifts the number of every member
 * after it.
 */
using System;

namespace CaptureAndConvert.Utilities {
    using System;
    using System.Diagnostics;

    public enum OperatingSystemProperties
    {
        #region

        BootDevice,

        BuildNumber,
        BuildType,
        Caption,
        CodeSet,
        CountryCode,
        CreationClassName, //Win32_OperatingSystem
        CSCreationClassName, //Win32_ComputerSystem
        CSDVersion,
        CSName, //Server name
        CurrentTimeZone,

        DataExecutionPrevention_Available,

        DataExecutionPrevention_32BitApplications,

        DataExecutionPrevention_Drivers,

        DataExecutionPrevention_SupportPolicy,
        Debug,
        Description,
        Distributed,
        EncryptionLevel,
        ForegroundApplicationBoost,
        FreePhysicalMemory,
        FreeSpaceInPagingFiles,
        FreeVirtualMemory,
        InstallDate,
        LargeSystemCache,
        LastBootUpTime,

        LocalDateTime,
        Locale,
        Manufacturer,
        MaxNumberOfProcesses,
        MaxProcessMemorySize,
        Name,
        NumberOfLicensedUsers,
        NumberOfProcesses,
        NumberOfUsers,
        OperatingSystemSKU,
        Organization,
        OSArchitecture,
        OSLanguage,
        OSProductSuite,
        OSType,
        OtherTypeDescription,
        PAEEnabled,
        PlusProductID,
        PlusVersionNumber,
        Primary,
        ProductType,
        QuantumLength,
        QuantumType,
        RegisteredUser,
        SerialNumber,
        ServicePackMajorVersion,
        ServicePackMinorVersion,
        SizeStoredInPagingFiles,
        Status,
        SuiteMask,
        SystemDevice,
        SystemDirectory,
        SystemDrive,
        TotalSwapSpaceSize,
        TotalVirtualMemorySize,
        TotalVisibleMemorySize,
        Version,
        /// <summary>
        /// WindowsDirectory, the last of the 64 members, has the value 63.
        /// </summary>
        WindowsDirectory

        #endregion
    }
}

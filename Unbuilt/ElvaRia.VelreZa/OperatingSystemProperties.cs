/*
 * Enumeration that gives an integer index to each of 64 operating system property names, from
 * BootDevice at 0 to WindowsDirectory at 63.
 */
#region Using directives

using System;

#endregion

namespace ElvaRia.VelreZa
{

    public enum OperatingSystemProperties
    {
        BootDevice = 0,
        /// <summary>
        /// Only the first two members have explicit values, and each later member takes the
        /// previous value plus one, as the trailing comments record: BuildType is 2 and Caption is
        /// 3.
        /// </summary>
        BuildNumber = 1,
        BuildType, //2
        Caption, //3
        CodeSet, //4
        CountryCode, //5
        CreationClassName, //6
        CSCreationClassName, //7
        CSDVersion, //8
        CSName, //9
        CurrentTimeZone, //10
        DataExecutionPrevention_Available, //11
        DataExecutionPrevention_32BitApplications, //12
        DataExecutionPrevention_Drivers, //13
        DataExecutionPrevention_SupportPolicy, //14
        Debug, //15
        Description, //16
        Distributed, //17
        EncryptionLevel, //18
        ForegroundApplicationBoost, //19
        FreePhysicalMemory, //20
        FreeSpaceInPagingFiles, //21
        FreeVirtualMemory, //22
        InstallDate, //23
        LargeSystemCache, //24
        LastBootUpTime, //25
        LocalDateTime, //26
        Locale, //27
        Manufacturer, //28
        MaxNumberOfProcesses, //29
        MaxProcessMemorySize, //30
        Name, //31
        NumberOfLicensedUsers, //32
        NumberOfProcesses, //33
        NumberOfUsers, //34
        OperatingSystemSKU, //35
        Organization, //36
        OSArchitecture, //37
        OSLanguage, //38
        OSProductSuite, //39
        OSType, //40
        OtherTypeDescription, //41
        PAEEnabled, //42
        PlusProductID, //43
        PlusVersionNumber, //44
        Primary, //45
        ProductType, //46
        QuantumLength, //47
        QuantumType, //48
        RegisteredUser, //49
        SerialNumber, //50
        ServicePackMajorVersion, //51
        ServicePackMinorVersion, //52
        SizeStoredInPagingFiles, //53
        Status, //54
        SuiteMask, //55
        SystemDevice, //56
        SystemDirectory, //57
        SystemDrive, //58
        TotalSwapSpaceSize, //59
        TotalVirtualMemorySize, //60
        TotalVisibleMemorySize, //61
        Version, //62
        /// <summary>
        /// This is the last of 64 members. Adding or removing a member anywhere above it changes
        /// the value of every member that follows, so the trailing numeric comments would then need
        /// to change too.
        /// </summary>
        WindowsDirectory//63
    }
}

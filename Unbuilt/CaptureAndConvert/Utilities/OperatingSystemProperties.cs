/*
 * Names the properties of the WMI Win32_OperatingSystem class, each with an explicit number. The
 * values run without gaps from 0x00 for BootDevice to 0x3F for WindowsDirectory, 64 members in
 * all, so a value can index an array of 64 slots, one per property.
 */
using System;

namespace CaptureAndConvert.Utilities
{
	/// <summary>
	/// System properties of Win32_OperatingSystem 
	/// </summary>
	public enum OperatingSystemProperties
	{
		BootDevice = 0x00,
		BuildNumber = 0x01,
		BuildType = 0x02,
		Caption = 0x03,
		CodeSet = 0x04,
		CountryCode = 0x05,
		CreationClassName = 0x06,
		CSCreationClassName = 0x07,
		CSDVersion = 0x08,
		CSName = 0x09,
		CurrentTimeZone = 0x0A,
		/// <summary>
		/// The member names match the WMI property names character for character, so Enum.GetName
		/// on a value gives the property's name.
		/// </summary>
		DataExecutionPrevention_Available = 0x0B,
		DataExecutionPrevention_32BitApplications = 0x0C,
		DataExecutionPrevention_Drivers = 0x0D,
		DataExecutionPrevention_SupportPolicy = 0x0E,
		Debug = 0x0F,
		Description = 0x10,
		Distributed = 0x11,
		EncryptionLevel = 0x12,
		ForegroundApplicationBoost = 0x13,
		FreePhysicalMemory = 0x14,
		FreeSpaceInPagingFiles = 0x15,
		FreeVirtualMemory = 0x16,
		InstallDate = 0x17,
		LargeSystemCache = 0x18,
		LastBootUpTime = 0x19,
		LocalDateTime = 0x1A,
		Locale = 0x1B,
		Manufacturer = 0x1C,
		MaxNumberOfProcesses = 0x1D,
		MaxProcessMemorySize = 0x1E,
		Name = 0x1F,
		NumberOfLicensedUsers = 0x20,
		NumberOfProcesses = 0x21,
		NumberOfUsers = 0x22,
		OperatingSystemSKU = 0x23,
		Organization = 0x24,
		OSArchitecture = 0x25,
		OSLanguage = 0x26,
		OSProductSuite = 0x27,
		OSType = 0x28,
		OtherTypeDescription = 0x29,
		PAEEnabled = 0x2A,
		PlusProductID = 0x2B,
		PlusVersionNumber = 0x2C,
		Primary = 0x2D,
		ProductType = 0x2E,
		QuantumLength = 0x2F,
		QuantumType = 0x30,
		RegisteredUser = 0x31,
		SerialNumber = 0x32,
		ServicePackMajorVersion = 0x33,
		ServicePackMinorVersion = 0x34,
		SizeStoredInPagingFiles = 0x35,
		Status = 0x36,
		SuiteMask = 0x37,
		SystemDevice = 0x38,
		SystemDirectory = 0x39,
		SystemDrive = 0x3A,
		TotalSwapSpaceSize = 0x3B,
		TotalVirtualMemorySize = 0x3C,
		TotalVisibleMemorySize = 0x3D,
		Version = 0x3E,
		WindowsDirectory = 0x3F
	}
}

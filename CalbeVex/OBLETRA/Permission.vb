' Implements machine-bound licensing with DSA signatures. A machine code is the SHA-1 hash of
' concatenated processor, BIOS and disk identifiers. A license is a DSA signature over that hash,
' made by CreateLicenseKey with a private key from CreateKeys. Activate stores the license bytes
' in a fixed file under the common application data folder, and IsValid checks them against the
' public key in the resources. Validate turns a failed check into InvalidLicenseKeyException, and
' Deactivate deletes the file. Any hardware change that alters one of the identifier strings
' changes the machine code, so a stored license stops verifying.
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Management
Imports ElvaRia.Components.WMI
Imports System.Net.NetworkInformation


Namespace OBLETRA
	Public Class Permission
		''' <summary>
		''' The strings are encoded as UTF-16 and hashed to 20 bytes, and the same hardware must
		''' keep yielding the same strings for a license to keep validating.
		''' </summary>
		Public Shared ReadOnly Property CurrentMachineCode() As Byte()
			Get
				Dim [string] As String = CPU_ID + BIOS_ID + Disk_ID
				Dim bytes As Byte() = UnicodeEncoding.Unicode.GetBytes([string])
				Dim sHA1CryptoProvider As New SHA1CryptoServiceProvider()
				Return sHA1CryptoProvider.ComputeHash(bytes)
			End Get
		End Property

		Public Shared Function CreateKeys() As String()
			Dim dSA As New DSACryptoServiceProvider()
			' Element 0 holds only the public parameters and element 1 also the private ones.
			' IsValid accepts only signatures made with the private half of the pair whose public
			' key is stored in the resources.
			Dim strings As String() = New String() {dSA.ToXmlString(False), dSA.ToXmlString(True)}
			Return strings
		End Function

		Public Shared Function CreateLicenseKey(ByVal machineCode As Byte(), ByVal privateKey As String) As Byte()
			Dim dSA As New DSACryptoServiceProvider()
			dSA.FromXmlString(privateKey)
			Dim dSASignatureFormatter As New DSASignatureFormatter(dSA)
			' The hash name must match the one set in IsValid. machineCode is already a SHA-1
			' hash, so it is signed as given rather than hashed again.
			dSASignatureFormatter.SetHashAlgorithm("SHA1")
			Return dSASignatureFormatter.CreateSignature(machineCode)
		End Function

		Public Shared Sub Validate()
			Dim valid As Boolean = IsValid()
			If Not valid Then
				Throw New InvalidLicenseKeyException()
			End If
		End Sub

		Public Shared Function IsValid() As Boolean
			Dim valid As Boolean = False
			' Any exception, whether from reading the file, parsing the key or querying hardware,
			' is swallowed, so a missing or unreadable license simply yields False.
			Try
				If System.IO.File.Exists(LicenseFilePath) Then
					Dim licenseKey As Byte() = System.IO.File.ReadAllBytes(LicenseFilePath)
					Dim dSA As New DSACryptoServiceProvider()
					dSA.FromXmlString(My.Resources.PublicKey)
					Dim dSASignatureDeformatter As New DSASignatureDeformatter(dSA)
					dSASignatureDeformatter.SetHashAlgorithm("SHA1")
					valid = dSASignatureDeformatter.VerifySignature(CurrentMachineCode, licenseKey)
				End If
			Catch ex As Exception
			End Try
			Return valid
		End Function

		Public Shared Sub Activate(ByVal license As Byte())
			Dim directoryName As String = System.IO.Path.GetDirectoryName(LicenseFilePath)
			If (Not System.IO.Directory.Exists(directoryName)) Then
				System.IO.Directory.CreateDirectory(directoryName)
			End If
			' Hidden and System are cleared first, because WriteAllBytes cannot overwrite a file
			' carrying those attributes.
			If (System.IO.File.Exists(LicenseFilePath)) Then
				System.IO.File.SetAttributes(LicenseFilePath, System.IO.FileAttributes.Normal)
			End If
			System.IO.File.WriteAllBytes(LicenseFilePath, license)
			' The attributes set here are the ones Deactivate and the next Activate reset before
			' touching the file.
			System.IO.File.SetAttributes(LicenseFilePath, System.IO.FileAttributes.Hidden Or System.IO.FileAttributes.System)
		End Sub

		Public Shared Sub Deactivate()
			If (System.IO.File.Exists(LicenseFilePath)) Then
				System.IO.File.SetAttributes(LicenseFilePath, System.IO.FileAttributes.Normal)
				System.IO.File.Delete(LicenseFilePath)
			End If
		End Sub

		Private Shared Function LicenseFilePath() As String
			Return Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\ElvaRia\247\license.dat"
		End Function

		''' <summary>
		''' Falls back from UniqueId to ProcessorId, then to Name, or to Manufacturer if Name is
		''' empty. MaxClockSpeed is appended only on that last path.
		''' </summary>
		Private Shared ReadOnly Property CPU_ID() As String
			Get
				Dim processor As Win32_Processor = Win32_Processor.GetFirstProcessor()
				Dim result As String = processor.UniqueId
				If String.IsNullOrEmpty(result) Then
					result = processor.ProcessorId
					If String.IsNullOrEmpty(result) Then
						result = processor.Name
						If String.IsNullOrEmpty(result) Then
							result = processor.Manufacturer
						End If
						result &= processor.MaxClockSpeed.ToString()
					End If
				End If
				Return result
			End Get
		End Property

		Private Shared ReadOnly Property BIOS_ID() As String
			Get
				Dim bios As Win32_BIOS = Win32_BIOS.CreateInstance()
				Return bios.Manufacturer + bios.SMBIOSBIOSVersion + bios.IdentificationCode + bios.SerialNumber + bios.Version
			End Get
		End Property

		Private Shared ReadOnly Property Disk_ID() As String
			Get
				Dim disk As Win32_DiskDrive = Win32_DiskDrive.CreateInstance()
				Return String.Concat(disk.Model, disk.Manufacturer, disk.Signature, disk.TotalHeads)
			End Get
		End Property

		Private Shared ReadOnly Property Baseboard_ID() As String
			Get
				Dim baseboard As Win32_BaseBoard = Win32_BaseBoard.CreateInstance()
				Return baseboard.Model + baseboard.Manufacturer + baseboard.Name + baseboard.Product + baseboard.SerialNumber
			End Get
		End Property

		Private Shared ReadOnly Property VideoController_ID() As String
			Get
				Dim videoCtrl As Win32_VideoController = Win32_VideoController.CreateInstance()
				Return videoCtrl.Name + videoCtrl.PNPDeviceID + videoCtrl.VideoProcessor
			End Get
		End Property

		Private Shared ReadOnly Property NIC_ID() As String
			Get
				Dim macs As List(Of String) = New List(Of String)()
				Dim IP_Enabled_NICs As List(Of String) = New List(Of String)(Win32_NetworkAdapterConfiguration.GetIpEnabledDeviceNames(True))
				For Each nicName As String In IP_Enabled_NICs
					Dim nic As Win32_NetworkAdapterConfiguration = Win32_NetworkAdapterConfiguration.CreateInstanceBy(nicName)
					If Not String.IsNullOrEmpty(nic.MACAddress) Then
						macs.Add(nic.MACAddress)
					End If
				Next
				' Sorting makes the joined string independent of the order in which adapters are
				' enumerated.
				macs.Sort()
				Return String.Join("", macs.ToArray())
			End Get
		End Property

	End Class
End Namespace

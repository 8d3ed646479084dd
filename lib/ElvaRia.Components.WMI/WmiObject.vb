Imports System.Management

''' <summary>
''' Thin wrappers over the WMI classes of the same names (root\cimv2, through System.Management).
''' WMI is a Windows host: where it is missing (Mono), the queries throw.
''' </summary>
Public MustInherit Class WmiObject

    Private ReadOnly _object As ManagementBaseObject

    Protected Sub New(ByVal obj As ManagementBaseObject)
        _object = obj
    End Sub

    Protected Function ReadString(ByVal propertyName As String) As String
        Dim value As Object = _object(propertyName)
        If value Is Nothing Then Return Nothing
        Return value.ToString()
    End Function

    Protected Function ReadUInt32(ByVal propertyName As String) As UInt32
        Dim value As Object = _object(propertyName)
        If value Is Nothing Then Return 0UI
        Return Convert.ToUInt32(value)
    End Function

    Friend Shared Function Query(ByVal wql As String) As List(Of ManagementBaseObject)
        Using searcher As New ManagementObjectSearcher(wql)
            Return searcher.Get().Cast(Of ManagementBaseObject)().ToList()
        End Using
    End Function

    ''' <summary>
    ''' The first instance of a WMI class; throws when the machine reports none.
    ''' </summary>
    Friend Shared Function First(ByVal wmiClass As String, Optional ByVal where As String = Nothing) As ManagementBaseObject
        Dim wql As String = "SELECT * FROM " & wmiClass
        If Not String.IsNullOrEmpty(where) Then wql &= " WHERE " & where
        Dim found As List(Of ManagementBaseObject) = Query(wql)
        If found.Count = 0 Then
            Throw New InvalidOperationException("WMI returned no instance of " & wmiClass & ".")
        End If
        Return found(0)
    End Function

    Friend Shared Function Quote(ByVal value As String) As String
        Return "'" & value.Replace("\", "\\").Replace("'", "\'") & "'"
    End Function

End Class

Public Class Win32_Processor
    Inherits WmiObject

    Private Sub New(ByVal obj As ManagementBaseObject)
        MyBase.New(obj)
    End Sub

    Public Shared Function GetFirstProcessor() As Win32_Processor
        Return New Win32_Processor(First("Win32_Processor"))
    End Function

    Public ReadOnly Property UniqueId() As String
        Get
            Return ReadString("UniqueId")
        End Get
    End Property

    Public ReadOnly Property ProcessorId() As String
        Get
            Return ReadString("ProcessorId")
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return ReadString("Name")
        End Get
    End Property

    Public ReadOnly Property Manufacturer() As String
        Get
            Return ReadString("Manufacturer")
        End Get
    End Property

    Public ReadOnly Property MaxClockSpeed() As UInt32
        Get
            Return ReadUInt32("MaxClockSpeed")
        End Get
    End Property

End Class

Public Class Win32_BIOS
    Inherits WmiObject

    Private Sub New(ByVal obj As ManagementBaseObject)
        MyBase.New(obj)
    End Sub

    Public Shared Function CreateInstance() As Win32_BIOS
        Return New Win32_BIOS(First("Win32_BIOS"))
    End Function

    Public ReadOnly Property Manufacturer() As String
        Get
            Return ReadString("Manufacturer")
        End Get
    End Property

    Public ReadOnly Property SMBIOSBIOSVersion() As String
        Get
            Return ReadString("SMBIOSBIOSVersion")
        End Get
    End Property

    Public ReadOnly Property IdentificationCode() As String
        Get
            Return ReadString("IdentificationCode")
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As String
        Get
            Return ReadString("SerialNumber")
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return ReadString("Version")
        End Get
    End Property

End Class

Public Class Win32_DiskDrive
    Inherits WmiObject

    Private Sub New(ByVal obj As ManagementBaseObject)
        MyBase.New(obj)
    End Sub

    ''' <summary>
    ''' The boot disk (Index 0).
    ''' </summary>
    Public Shared Function CreateInstance() As Win32_DiskDrive
        Return New Win32_DiskDrive(First("Win32_DiskDrive", "Index = 0"))
    End Function

    Public ReadOnly Property Model() As String
        Get
            Return ReadString("Model")
        End Get
    End Property

    Public ReadOnly Property Manufacturer() As String
        Get
            Return ReadString("Manufacturer")
        End Get
    End Property

    Public ReadOnly Property Signature() As UInt32
        Get
            Return ReadUInt32("Signature")
        End Get
    End Property

    Public ReadOnly Property TotalHeads() As UInt32
        Get
            Return ReadUInt32("TotalHeads")
        End Get
    End Property

End Class

Public Class Win32_BaseBoard
    Inherits WmiObject

    Private Sub New(ByVal obj As ManagementBaseObject)
        MyBase.New(obj)
    End Sub

    Public Shared Function CreateInstance() As Win32_BaseBoard
        Return New Win32_BaseBoard(First("Win32_BaseBoard"))
    End Function

    Public ReadOnly Property Model() As String
        Get
            Return ReadString("Model")
        End Get
    End Property

    Public ReadOnly Property Manufacturer() As String
        Get
            Return ReadString("Manufacturer")
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return ReadString("Name")
        End Get
    End Property

    Public ReadOnly Property Product() As String
        Get
            Return ReadString("Product")
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As String
        Get
            Return ReadString("SerialNumber")
        End Get
    End Property

End Class

Public Class Win32_VideoController
    Inherits WmiObject

    Private Sub New(ByVal obj As ManagementBaseObject)
        MyBase.New(obj)
    End Sub

    Public Shared Function CreateInstance() As Win32_VideoController
        Return New Win32_VideoController(First("Win32_VideoController"))
    End Function

    Public ReadOnly Property Name() As String
        Get
            Return ReadString("Name")
        End Get
    End Property

    Public ReadOnly Property PNPDeviceID() As String
        Get
            Return ReadString("PNPDeviceID")
        End Get
    End Property

    Public ReadOnly Property VideoProcessor() As String
        Get
            Return ReadString("VideoProcessor")
        End Get
    End Property

End Class

Public Class Win32_NetworkAdapterConfiguration
    Inherits WmiObject

    Private Sub New(ByVal obj As ManagementBaseObject)
        MyBase.New(obj)
    End Sub

    ''' <summary>
    ''' Descriptions of the adapters whose IPEnabled equals ipEnabled; CreateInstanceBy takes one back.
    ''' </summary>
    Public Shared Function GetIpEnabledDeviceNames(ByVal ipEnabled As Boolean) As String()
        Dim names As New List(Of String)
        For Each nic As ManagementBaseObject In Query("SELECT Description FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = " & ipEnabled.ToString().ToUpperInvariant())
            names.Add(CStr(nic("Description")))
        Next
        Return names.ToArray()
    End Function

    Public Shared Function CreateInstanceBy(ByVal description As String) As Win32_NetworkAdapterConfiguration
        Return New Win32_NetworkAdapterConfiguration(First("Win32_NetworkAdapterConfiguration", "Description = " & Quote(description)))
    End Function

    Public ReadOnly Property MACAddress() As String
        Get
            Return ReadString("MACAddress")
        End Get
    End Property

End Class

' Stand-in for the COM type library Interop.Scripting (Microsoft Scripting Runtime, scrrun.dll):
' FileSystemObject's drive lookups, handing on to System.IO.DriveInfo. Only the members the
' product calls.
Imports System.IO

Namespace Scripting

    Public Enum DriveTypeConst
        UnknownType = 0
        Removable = 1
        Fixed = 2
        Remote = 3
        CDRom = 4
        RamDisk = 5
    End Enum

    Public Class Drive
        Private ReadOnly info As DriveInfo

        Friend Sub New(ByVal info As DriveInfo)
            Me.info = info
        End Sub

        ''' <summary>The drive letter without colon ("C"); on systems without letters, the mount point.</summary>
        Public ReadOnly Property DriveLetter As String
            Get
                Return info.Name.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar, ":"c)
            End Get
        End Property

        Public ReadOnly Property IsReady As Boolean
            Get
                Return info.IsReady
            End Get
        End Property

        Public ReadOnly Property DriveType As DriveTypeConst
            Get
                Select Case info.DriveType
                    Case IO.DriveType.Removable : Return DriveTypeConst.Removable
                    Case IO.DriveType.Fixed : Return DriveTypeConst.Fixed
                    Case IO.DriveType.Network : Return DriveTypeConst.Remote
                    Case IO.DriveType.CDRom : Return DriveTypeConst.CDRom
                    Case IO.DriveType.Ram : Return DriveTypeConst.RamDisk
                    Case Else : Return DriveTypeConst.UnknownType
                End Select
            End Get
        End Property
    End Class

    Public Class FileSystemObject

        Public ReadOnly Property Drives As IEnumerable(Of Drive)
            Get
                Return DriveInfo.GetDrives().Select(Function(d) New Drive(d)).ToList()
            End Get
        End Property

        ''' <summary>The drive part of a path ("C:"), or its root where paths have no drive letters.</summary>
        Public Function GetDriveName(ByVal path As String) As String
            Return IO.Path.GetPathRoot(IO.Path.GetFullPath(path)).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
        End Function

        ''' <summary>The drive a drive name or path lies on (the longest matching root).</summary>
        Public Function GetDrive(ByVal driveSpec As String) As Drive
            Dim full As String = If(String.IsNullOrEmpty(driveSpec), IO.Path.DirectorySeparatorChar.ToString(), driveSpec)
            If full.EndsWith(":") Then full &= IO.Path.DirectorySeparatorChar
            Dim match = DriveInfo.GetDrives().Where(Function(d) full.StartsWith(d.Name, StringComparison.OrdinalIgnoreCase) OrElse (full & IO.Path.DirectorySeparatorChar).StartsWith(d.Name, StringComparison.OrdinalIgnoreCase)).
                OrderByDescending(Function(d) d.Name.Length).FirstOrDefault()
            If match Is Nothing Then Throw New IOException(String.Format("Drive {0} was not found.", driveSpec))
            Return New Drive(match)
        End Function
    End Class

End Namespace

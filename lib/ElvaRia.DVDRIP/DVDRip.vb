' The DVD ripping library ElvaRia.DVDRIP: lists the CD-ROM drives (System.IO.DriveInfo) and copies
' the main title of an unencrypted DVD (its VIDEO_TS VOB files) into one MPEG file. Only the members
' the DVR (DigitalVideoRecorder) calls.
Imports System.IO
Imports System.Windows.Forms
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.DVDRIP.Data

Namespace ElvaRia.DVDRIP.Data
    ''' <summary>
    ''' A CD/DVD drive: its root ("D:\"), the label of the disc in it, and whether a disc is in.
    ''' </summary>
    Public Class CDRomDevice
        Public Property Drive As String
        Public Property VolumeName As String
        Public Property MediaLoaded As Boolean
    End Class

    Public NotInheritable Class DVDRipGlobalData
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The drives DeviceOperation.GetCDRom found last.
        ''' </summary>
        Public Shared ReadOnly CDRomDevices As New List(Of CDRomDevice)
    End Class
End Namespace

Namespace ElvaRia.DVDRIP.BLL
    Public NotInheritable Class DeviceOperation
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Refills DVDRipGlobalData.CDRomDevices with the machine's CD/DVD drives.
        ''' </summary>
        Public Shared Sub GetCDRom()
            DVDRipGlobalData.CDRomDevices.Clear()
            For Each info As DriveInfo In DriveInfo.GetDrives()
                If info.DriveType = DriveType.CDRom Then
                    Dim device As New Data.CDRomDevice With {.Drive = info.Name, .MediaLoaded = info.IsReady}
                    If info.IsReady Then device.VolumeName = info.VolumeLabel
                    DVDRipGlobalData.CDRomDevices.Add(device)
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Copies the largest title set of the disc in a drive (VIDEO_TS\VTS_nn_1.VOB, _2, ...) into
    ''' &lt;targetFolder&gt;\&lt;volumeName&gt;.mpg, reporting progress to the IProgressMonitor of
    ''' the services given.
    ''' </summary>
    Public Class DVDRipper
        Private ReadOnly _drive As String
        Private ReadOnly _services As IServiceProvider

        Public ReadOnly Property TargetFile As String

        Public Sub New(ByVal drive As String, ByVal targetFolder As String, ByVal volumeName As String, ByVal services As IServiceProvider)
            _drive = drive
            _services = services
            Dim name As String = If(String.IsNullOrEmpty(volumeName), "DVD", volumeName)
            TargetFile = Path.Combine(targetFolder, name & ".mpg")
        End Sub

        Public Sub StartRun()
            Dim videoTs As String = Path.Combine(_drive, "VIDEO_TS")
            If Not Directory.Exists(videoTs) Then Return
            ' The main title is the title set with the most data.
            Dim titleSets = Directory.GetFiles(videoTs, "VTS_*_*.VOB") _
                .Where(Function(f) Not Path.GetFileNameWithoutExtension(f).EndsWith("_0")) _
                .GroupBy(Function(f) Path.GetFileName(f).Substring(0, 6)) _
                .OrderByDescending(Function(g) g.Sum(Function(f) New FileInfo(f).Length))
            If Not titleSets.Any() Then Return
            Dim parts As List(Of String) = titleSets.First().OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToList()
            Dim total As Long = parts.Sum(Function(f) New FileInfo(f).Length)
            Dim monitor As IProgressMonitor = If(_services Is Nothing, Nothing, TryCast(_services.GetService(GetType(IProgressMonitor)), IProgressMonitor))
            If monitor IsNot Nothing Then
                monitor.Minimum = 0
                monitor.Maximum = 100
            End If
            Dim done As Long = 0
            Dim buffer(1048575) As Byte
            Using output As New FileStream(TargetFile, FileMode.Create, FileAccess.Write)
                For Each part As String In parts
                    Using input As New FileStream(part, FileMode.Open, FileAccess.Read)
                        Dim read As Integer = input.Read(buffer, 0, buffer.Length)
                        While read > 0
                            output.Write(buffer, 0, read)
                            done += read
                            If monitor IsNot Nothing AndAlso total > 0 Then monitor.Value = CInt(done * 100 \ total)
                            read = input.Read(buffer, 0, buffer.Length)
                        End While
                    End Using
                Next
            End Using
        End Sub
    End Class
End Namespace

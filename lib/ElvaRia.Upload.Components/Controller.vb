Imports System.IO
Imports System.Threading

Namespace ElvaRia.Upload.Components.Controller

    ''' <summary>
    ''' A procedure that runs on its own thread and reports its start, abort and end.
    ''' </summary>
    Public Interface IProcedureController
        Inherits IDisposable

        Event ProcedureStarted As EventHandler
        Event ProcedureAborted As EventHandler
        Event ProcedureFinished As EventHandler

        Sub Start(ByVal parameter As Object)
        Sub [Stop]()
        Sub Abort()
    End Interface

    ''' <summary>
    ''' Runs Run(parameter) on a background thread. Stop asks the thread to end (Stopping turns
    ''' True), Abort ends it at once.
    ''' </summary>
    Public MustInherit Class ThreadController
        Implements IProcedureController

        Private worker As Thread
        Private ReadOnly finishedSignal As New ManualResetEvent(True)

        Public Event ProcedureStarted As EventHandler Implements IProcedureController.ProcedureStarted
        Public Event ProcedureAborted As EventHandler Implements IProcedureController.ProcedureAborted
        Public Event ProcedureFinished As EventHandler Implements IProcedureController.ProcedureFinished

        Protected MustOverride Sub Run(ByVal parameter As Object)

        Public ReadOnly Property Disposed As Boolean
        Public ReadOnly Property Stopping As Boolean

        Public ReadOnly Property Running As Boolean
            Get
                Return worker IsNot Nothing AndAlso worker.IsAlive
            End Get
        End Property

        Public Sub Start(ByVal parameter As Object) Implements IProcedureController.Start
            If Running Then Return
            _Stopping = False
            finishedSignal.Reset()
            worker = New Thread(Sub()
                                    Try
                                        Run(parameter)
                                    Finally
                                        finishedSignal.Set()
                                    End Try
                                End Sub) With {.IsBackground = True, .Name = Me.GetType().Name}
            worker.Start()
        End Sub

        Public Sub [Stop]() Implements IProcedureController.Stop
            _Stopping = True
        End Sub

        Public Sub Abort() Implements IProcedureController.Abort
            _Stopping = True
            If Running Then worker.Abort()
        End Sub

        ''' <summary>
        ''' Blocks until Run has returned (at once when it never started).
        ''' </summary>
        Public Function Wait(Optional ByVal millisecondsTimeout As Integer = Timeout.Infinite) As Boolean
            Return finishedSignal.WaitOne(millisecondsTimeout)
        End Function

        Protected Overridable Sub OnProcedureStarted(ByVal e As EventArgs)
            RaiseEvent ProcedureStarted(Me, e)
        End Sub

        Protected Overridable Sub OnProcedureAborted(ByVal e As EventArgs)
            RaiseEvent ProcedureAborted(Me, e)
        End Sub

        Protected Overridable Sub OnProcedureFinished(ByVal e As EventArgs)
            RaiseEvent ProcedureFinished(Me, e)
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _Disposed Then
                If disposing Then
                    Abort()
                    finishedSignal.Close()
                End If
                _Disposed = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Start-up checks of the folders the service writes to.
    ''' </summary>
    Public Class EnvironmentAnalyst
        ''' <summary>
        ''' Tries to write and delete a file in each library folder and logs each folder that
        ''' refuses it. Returns True when every folder can be written.
        ''' </summary>
        Public Shared Function AnalyzeFolderPermissions() As Boolean
            Dim allWritable As Boolean = True
            Dim folders As New List(Of String)
            Dim libraryPaths As New List(Of String)
            Try
                Using netEx As New FenviNor.CvNetEx()
                    libraryPaths.Add(netEx.GetLibraryServerDataPath())
                    libraryPaths.Add(netEx.GetLibraryServerLocalCachePath())
                End Using
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Cannot read the library folders.", "{0C6E2F3A-9B1D-4E7C-8A5F-3D2B1C0E9F47}")
            End Try
            libraryPaths.Add(AppDomain.CurrentDomain.BaseDirectory)
            For Each path In libraryPaths
                If Not String.IsNullOrEmpty(path) AndAlso Not folders.Contains(path) Then folders.Add(path)
            Next
            For Each folder In folders
                Try
                    If Not Directory.Exists(folder) Then
                        FenviNor.Log.LoggerManager(Of CvLogger).RecordMessage(Nothing, String.Format("Folder {0} does not exist.", folder), "{1D1E0C4B-7D0E-4E54-9E1C-93B0C2B5A1F1}")
                        allWritable = False
                        Continue For
                    End If
                    Dim probe = System.IO.Path.Combine(folder, Guid.NewGuid().ToString("N") & ".tmp")
                    File.WriteAllText(probe, String.Empty)
                    File.Delete(probe)
                Catch ex As Exception
                    allWritable = False
                    FenviNor.Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("No write permission on folder {0}.", folder), "{5B0F7B1E-3C8F-4F51-8C7E-2A7E4F9C6D10}")
                End Try
            Next
            Return allWritable
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Controller.Configuration
    ''' <summary>
    ''' Address of the local cache server players are pointed at.
    ''' </summary>
    Public Class CacheServerInfoManager
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public Function GetDefaultCacheServerAddress() As String
            Dim address = CvHomeUser.ReadValue(FenviNor.CvRegConstants.HOME_KEY_NAME, FenviNor.CvRegConstants.HOME_LOCAL_SERVER_ADDRESS, String.Empty)
            If String.IsNullOrEmpty(address) Then address = System.Net.Dns.GetHostName()
            Return address
        End Function
    End Class
End Namespace

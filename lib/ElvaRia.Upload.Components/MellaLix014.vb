Imports System.ComponentModel.Design
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Namespace ElvaRia.Upload.Components.Controller

    ''' <summary>
    ''' Runs one task (BeginProcessTask) on a pool thread: ProcessStarted, then ProcessCompleted, or
    ''' ProcessAborted with the exception that ended it; EndProcessTask runs last either way.
    ''' Services of the task come from the provider given to the constructor.
    ''' </summary>
    Public MustInherit Class ProcessControllerInThreadPool
        Implements IServiceProvider, IDisposable

        Public Event ProcessStarted As EventHandler
        Public Event ProcessAborted As EventHandler(Of ProcessAbortedEventArgs)
        Public Event ProcessCompleted As EventHandler

        Private ReadOnly services As ServiceContainer
        Private ReadOnly finished As New ManualResetEvent(True)
        Private _running As Integer

        Protected Sub New(ByVal parentProvider As IServiceProvider)
            services = New ServiceContainer(parentProvider)
        End Sub

        Public ReadOnly Property Running As Boolean
            Get
                Return Thread.VolatileRead(_running) = 1
            End Get
        End Property

        ''' <summary>Set by Stop; a long task checks it and ends early.</summary>
        Protected ReadOnly Property Stopping As Boolean

        ''' <summary>Starts the task unless it is running; waitUntilFinished blocks until it has ended.</summary>
        Public Sub Start(ByVal waitUntilFinished As Boolean)
            If Interlocked.CompareExchange(_running, 1, 0) <> 0 Then Return
            _Stopping = False
            finished.Reset()
            ThreadPool.QueueUserWorkItem(AddressOf Run)
            If waitUntilFinished Then finished.WaitOne()
        End Sub

        Public Sub [Stop]()
            _Stopping = True
        End Sub

        ''' <summary>True when the task ended within the timeout (milliseconds).</summary>
        Public Function WaitForFinish(ByVal timeout As Integer) As Boolean
            Return finished.WaitOne(timeout)
        End Function

        Private Sub Run(ByVal state As Object)
            Try
                RaiseEvent ProcessStarted(Me, EventArgs.Empty)
                BeginProcessTask()
                OnProcessCompleted(EventArgs.Empty)
            Catch ex As Exception
                OnProcessAborted(New ProcessAbortedEventArgs(ex))
            Finally
                Try
                    EndProcessTask()
                Finally
                    Thread.VolatileWrite(_running, 0)
                    finished.Set()
                End Try
            End Try
        End Sub

        Protected MustOverride Sub BeginProcessTask()

        Protected Overridable Sub EndProcessTask()
        End Sub

        Protected Overridable Sub OnProcessAborted(ByVal e As ProcessAbortedEventArgs)
            RaiseEvent ProcessAborted(Me, e)
        End Sub

        Protected Overridable Sub OnProcessCompleted(ByVal e As EventArgs)
            RaiseEvent ProcessCompleted(Me, e)
        End Sub

        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            Return services.GetService(serviceType)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
            services.Dispose()
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Controller.WindowsService

    ''' <summary>The account a Windows service logs on as.</summary>
    <Serializable()>
    Public Class ServiceStartCredential
        Public Property UserName As String
        Public Property Password As String

        ''' <summary>The built-in LocalSystem account (no password).</summary>
        Public Shared ReadOnly Property LocalSystem As New ServiceStartCredential With {.UserName = "LocalSystem", .Password = String.Empty}
    End Class

    Public Class WindowsServiceException
        Inherits Exception

        Public Sub New(ByVal errorCode As Integer, ByVal errorMessage As String)
            MyBase.New(errorMessage)
            Me.ErrorCode = errorCode
            Me.ErrorMessage = errorMessage
        End Sub

        ''' <summary>The Win32 result of the service call (2 = access denied / not found on the service control manager).</summary>
        Public ReadOnly Property ErrorCode As Integer
        Public ReadOnly Property ErrorMessage As String
    End Class

    ''' <summary>
    ''' Reads and changes the logon account of one installed Windows service: the account is the
    ''' service key's ObjectName in the registry, a change goes through the service control manager
    ''' (sc.exe config). Without admin rights the change is handed to an elevated run of the program
    ''' (-servicename:&lt;name&gt; -servicecredential:&lt;file&gt; switches) with the credential in a protected file.
    ''' </summary>
    Public Class WindowsServiceManager

        Private ReadOnly serviceName As String

        Public Sub New(ByVal serviceName As String)
            Me.serviceName = serviceName
        End Sub

        Public Function GetCredential() As ServiceStartCredential
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & serviceName)
                If key Is Nothing Then Return Nothing
                Return New ServiceStartCredential With {.UserName = CStr(key.GetValue("ObjectName", ServiceStartCredential.LocalSystem.UserName))}
            End Using
        End Function

        Public Sub SetCredential(ByVal credential As ServiceStartCredential)
            Dim info As New ProcessStartInfo("sc.exe", String.Format("config ""{0}"" obj= ""{1}"" password= ""{2}""", serviceName, credential.UserName, credential.Password)) With {
                .UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardOutput = True}
            Using process As Process = Process.Start(info)
                Dim output As String = process.StandardOutput.ReadToEnd()
                process.WaitForExit()
                If process.ExitCode <> 0 Then Throw New WindowsServiceException(process.ExitCode, output.Trim())
            End Using
        End Sub

        ''' <summary>Runs the program elevated to apply the credential; True when it reported success.</summary>
        Public Function SetCredentialInUAC(ByVal credential As ServiceStartCredential, ByVal executablePath As String) As Boolean
            Dim credentialFile As String = Path.GetTempFileName()
            Try
                SerializeCredential(credential, credentialFile)
                Dim info As New ProcessStartInfo(executablePath, String.Format("""-servicename:{0}"" ""-servicecredential:{1}""", serviceName, credentialFile)) With {.Verb = "runas", .UseShellExecute = True}
                Using process As Process = Process.Start(info)
                    process.WaitForExit()
                    Return process.ExitCode = 0
                End Using
            Finally
                If File.Exists(credentialFile) Then File.Delete(credentialFile)
            End Try
        End Function

        ''' <summary>Writes the credential protected for the current user (DPAPI).</summary>
        Public Sub SerializeCredential(ByVal credential As ServiceStartCredential, ByVal filePath As String)
            Dim plain As Byte() = Encoding.UTF8.GetBytes(String.Concat(credential.UserName, vbNullChar, credential.Password))
            File.WriteAllBytes(filePath, ProtectedData.Protect(plain, Nothing, DataProtectionScope.CurrentUser))
        End Sub

        Public Function DeserializeCredential(ByVal filePath As String) As ServiceStartCredential
            Dim parts As String() = Encoding.UTF8.GetString(ProtectedData.Unprotect(File.ReadAllBytes(filePath), Nothing, DataProtectionScope.CurrentUser)).Split(vbNullChar(0))
            Return New ServiceStartCredential With {.UserName = parts(0), .Password = If(parts.Length > 1, parts(1), String.Empty)}
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Data

    ''' <summary>The kinds of online link of a record (bit values; ShowIfSync* mark the links shown for synced mobile/tablet copies).</summary>
    <Flags()>
    Public Enum LinkType
        Wireless = 1
        Home = 2
        HdPlus = 4
        WmvEncode = 8
        ElvariaStructureBlog = 16
        ShowIfSyncMobile = 32
        ShowIfSyncTablet = 64
    End Enum

End Namespace

Namespace ElvaRia.Upload.Components

    ''' <summary>
    ''' A named list of values that expire: an item not read or written for SlidingExpiryTime is
    ''' dropped. Lists with the same ID share their items.
    ''' </summary>
    Public Class TemporaryList(Of T)

        Private Shared ReadOnly lists As New Dictionary(Of String, Dictionary(Of String, KeyValuePair(Of T, DateTime)))
        Private ReadOnly items As Dictionary(Of String, KeyValuePair(Of T, DateTime))

        Public Sub New(ByVal listId As String)
            SyncLock lists
                If Not lists.TryGetValue(listId, items) Then
                    items = New Dictionary(Of String, KeyValuePair(Of T, DateTime))
                    lists.Add(listId, items)
                End If
            End SyncLock
        End Sub

        Public Property SlidingExpiryTime As TimeSpan = TimeSpan.FromMinutes(20)

        ''' <summary>The item, or the type's default when it is absent or has expired.</summary>
        Public Function GetItem(ByVal key As String) As T
            SyncLock items
                Dim entry As KeyValuePair(Of T, DateTime)
                If Not items.TryGetValue(key, entry) Then Return Nothing
                If DateTime.UtcNow - entry.Value > SlidingExpiryTime Then
                    items.Remove(key)
                    Return Nothing
                End If
                items(key) = New KeyValuePair(Of T, DateTime)(entry.Key, DateTime.UtcNow)
                Return entry.Key
            End SyncLock
        End Function

        Public Sub SetItem(ByVal key As String, ByVal value As T)
            SyncLock items
                items(key) = New KeyValuePair(Of T, DateTime)(value, DateTime.UtcNow)
            End SyncLock
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Extensions

    Public Module StringExtension

        ''' <summary>Turns the line breaks of stored text (\n, \r or \r\n) into the \r\n a text box shows.</summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function FormatLineBreak(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            Return text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf)
        End Function

    End Module

End Namespace

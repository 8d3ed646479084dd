Imports System.IO
Imports System.Net
Imports System.Threading
Imports Microsoft.Win32
Imports FenviNor

Namespace ElvaRia.Upload.Components

    ''' <summary>
    ''' Home account kinds. Flags, so a user type can hold several.
    ''' </summary>
    <Flags()>
    Public Enum AccountType As Integer
        None = 0
        Producer = 1
        Consumer = 2
        Business = 4
        CvHome = 8
    End Enum

    Public Class CvEnums
        <Flags()>
        Public Enum CvUserType As Integer
            None = 0
            Producer = 1
            Consumer = 2
            Business = 4
            CvHome = 8
            System = 16
        End Enum
    End Class

    Public Enum LogMessageLevel As Integer
        Debug = 0
        Info = 1
        Warning = 2
        [Error] = 3
    End Enum

    Public Enum LogLevel As Integer
        Errors = 0
        Warnings = 1
        Information = 2
    End Enum

    Public Enum VideoValidationStatus As Integer
        OK = 0
        Normal = 0
        IncorrectFileSize = 1
        IncorrectDuration = 2
    End Enum

    Public Interface IDisplayer
        Property Message() As String
    End Interface

    Public Interface IProgressDisplayer
        Inherits IDisplayer
        Property Progress() As Double
    End Interface

    ''' <summary>
    ''' Carries the exception that ended a process.
    ''' </summary>
    Public Class ProcessAbortedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal exception As Exception)
            Me.Exception = exception
        End Sub

        Public ReadOnly Property Exception As Exception
    End Class

    ''' <summary>
    ''' Log category of the components: its logger is shared with the host's main logger.
    ''' </summary>
    Public Class CvLogger
        Inherits FenviNor.Log.LoggerBase
    End Class

    Public Class CvLog
        Inherits FenviNor.Log.LoggerManager(Of CvLogger)
    End Class

    Public Module ServiceProviderExtension
        ''' <summary>
        ''' Typed form of IServiceProvider.GetService; Nothing when the service is not there.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetService(Of T)(ByVal provider As IServiceProvider) As T
            If provider Is Nothing Then Return Nothing
            Return CType(provider.GetService(GetType(T)), T)
        End Function
    End Module

    ''' <summary>
    ''' Access tokens handed out one at a time: a token is an Integer field, 0 when free and 1
    ''' while taken.
    ''' </summary>
    Public Class ThreadSafeAccessor
        Private Const POLL_INTERVAL As Integer = 10

        ''' <summary>
        ''' Takes the token, waiting at most timeout milliseconds (Timeout.Infinite waits for
        ''' ever); False when it stayed taken.
        ''' </summary>
        Public Shared Function AcquireAccess(ByRef token As Integer, Optional ByVal timeout As Integer = Threading.Timeout.Infinite) As Boolean
            Dim waited As New Stopwatch()
            waited.Start()
            Do
                If Interlocked.CompareExchange(token, 1, 0) = 0 Then Return True
                If timeout <> Threading.Timeout.Infinite AndAlso waited.ElapsedMilliseconds >= timeout Then Return False
                Thread.Sleep(POLL_INTERVAL)
            Loop
        End Function

        Public Shared Sub ReturnAccess(ByRef token As Integer)
            Interlocked.Exchange(token, 0)
        End Sub
    End Class

    Public Class FileUtil
        ''' <summary>
        ''' Opens a file for reading while other processes may still write it.
        ''' </summary>
        Public Shared Function GetReadOnlyFileStream(ByVal filePath As String) As FileStream
            Return New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
        End Function
    End Class

    ''' <summary>
    ''' The home account of this library: registry values under HKLM\SOFTWARE\ElvaRia\ElvaRia Home
    ''' and the library's proxy settings.
    ''' </summary>
    Public Class CvHomeUser
        Implements IDisposable

        Public Sub New()
            Proxy = ReadProxy()
            UserName = ReadHome(CvRegConstants.HOME_USER_NAME_2, ReadHome(CvRegConstants.HOME_USER_NAME_1, String.Empty))
            Password = ReadHome(CvRegConstants.HOME_PASSWORD_2, ReadHome(CvRegConstants.HOME_PASSWORD_1, String.Empty))
            CacheServerAddress = ReadHome(CvRegConstants.HOME_LOCAL_SERVER_ADDRESS, String.Empty)
            Dim userType As Integer
            If Integer.TryParse(ReadHome("UserType", "0"), userType) Then CurrentUserType = CType(userType, AccountType)
            IsLocalCacheEnabled = ReadHome("LocalCacheEnabled", "0") = "1"
            IsBinaryDataRemovalEnabled = ReadLibrary(CvRegConstants.LIBRARY_BINARY_DATA_REMOVAL, "0") = "1"
        End Sub

        Public Property UserName As String
        Public Property Password As String
        Public Property CurrentUserType As AccountType
        Public Property IsLocalCacheEnabled As Boolean
        Public Property IsBinaryDataRemovalEnabled As Boolean
        Public Property CacheServerAddress As String

        ''' <summary>
        ''' The proxy for web requests; at first the library's, Nothing when it uses none.
        ''' </summary>
        Public Property Proxy As IWebProxy

        Private Shared Function ReadProxy() As IWebProxy
            If ReadLibrary(CvRegConstants.LIBRARY_PROXY_ENABLE, "0") <> "1" Then Return Nothing
            Dim address = ReadLibrary(CvRegConstants.LIBRARY_PROXY_ADDRESS, String.Empty)
            If String.IsNullOrEmpty(address) Then Return Nothing
            Dim port = ReadLibrary(CvRegConstants.LIBRARY_PROXY_PORT, "80")
            Dim result As New WebProxy(address & ":" & port, True)
            Dim user = ReadLibrary(CvRegConstants.LIBRARY_PROXY_USER_NAME, ReadLibrary(CvRegConstants.LIBRARY_PROXY_USER_NAME_2, String.Empty))
            If Not String.IsNullOrEmpty(user) Then
                result.Credentials = New NetworkCredential(user, ReadLibrary(CvRegConstants.LIBRARY_PROXY_PASSWORD, ReadLibrary(CvRegConstants.LIBRARY_PROXY_PASSWORD_2, String.Empty)))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Asks the Home web service for this account's customer record.
        ''' </summary>
        Public Function GetCustomerInfo() As au.com.elvaria.home.CustomerInfo
            Using service As New au.com.elvaria.home.HomeService() With {.Proxy = Proxy}
                Return service.GetCustomerInfo(UserName, Password)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Shared Function ReadHome(ByVal name As String, ByVal defaultValue As String) As String
            Return ReadValue(CvRegConstants.HOME_KEY_NAME, name, defaultValue)
        End Function

        Private Shared Function ReadLibrary(ByVal name As String, ByVal defaultValue As String) As String
            Return ReadValue(CvRegConstants.LIBRARY_KEY_NAME, name, defaultValue)
        End Function

        Friend Shared Function ReadValue(ByVal keyName As String, ByVal name As String, ByVal defaultValue As String) As String
            Try
                Using key = Registry.LocalMachine.OpenSubKey(keyName)
                    If key Is Nothing Then Return defaultValue
                    Dim value = key.GetValue(name)
                    Return If(value Is Nothing, defaultValue, value.ToString())
                End Using
            Catch ex As Exception
                Return defaultValue
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Record checksums as the Home service knows them: a GUID made from the account and the
    ''' record ID, so the same record gets the same GUID on every run.
    ''' </summary>
    Public Class CvHomeCalculator
        Implements IDisposable

        Private ReadOnly user As CvHomeUser

        Public Sub New(ByVal homeUser As CvHomeUser)
            user = homeUser
        End Sub

        Public Function CalculateRecordChecksum(ByVal recordId As Integer) As Guid
            Using md5 = System.Security.Cryptography.MD5.Create()
                Dim text = String.Format("{0}|{1}", If(user Is Nothing, String.Empty, user.UserName).ToUpperInvariant(), recordId)
                Return New Guid(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text)))
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Imports System.Threading

Namespace ElvaRia.Library.Components.Host

    ''' <summary>
    ''' The services every library component host has: a displayer (console and trace) and a
    ''' scheduler. Online services (SSO, echo, content deleter) come from the online host, absent here.
    ''' </summary>
    Public Class HostServiceProvider
        Public Shared Function CreateBasicServices(ByVal parentProvider As IServiceProvider) As IServiceProvider
            Dim container As New System.ComponentModel.Design.ServiceContainer(parentProvider)
            container.AddService(GetType(ElvaRia.Upload.Components.IDisplayer), New ConsoleDisplayer())
            container.AddService(GetType(ILibraryScheduler), New TimerScheduler())
            Return container
        End Function

        Private Class ConsoleDisplayer
            Implements ElvaRia.Upload.Components.IDisplayer
            Private text As String
            Public Property Message As String Implements ElvaRia.Upload.Components.IDisplayer.Message
                Get
                    Return text
                End Get
                Set(ByVal value As String)
                    text = value
                    Console.WriteLine(value)
                    Trace.WriteLine(value)
                End Set
            End Property
        End Class

        Private Class TimerScheduler
            Implements ILibraryScheduler
            Private ReadOnly timers As New List(Of Timer)
            Public Sub Add(ByVal callback As TimerCallback, ByVal state As Object, ByVal dueTime As Integer, ByVal period As Integer) Implements ILibraryScheduler.Add
                SyncLock timers
                    timers.Add(New Timer(callback, state, dueTime, period))
                End SyncLock
            End Sub
        End Class
    End Class

End Namespace

Namespace ElvaRia.Library.DownloadService.Host
    Public Class ProxyUtil
        ''' <summary>The proxy the library is set to use (CvNetEx.GetCurrentProxy).</summary>
        Public Shared Function GetCurrentProxySettings() As System.Net.IWebProxy
            Using net As New FenviNor.CvNetEx
                Return net.GetCurrentProxy()
            End Using
        End Function
    End Class
    Public Class HostServiceProvider
        Public Shared Property CountryCode As String
        Public Shared Property CustomerGuid As Guid
        Public Shared Function CreateBasicServices(ByVal parentProvider As IServiceProvider) As IServiceProvider
            Return New System.ComponentModel.Design.ServiceContainer(parentProvider)
        End Function
    End Class
End Namespace

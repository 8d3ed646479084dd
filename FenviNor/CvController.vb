' Holds an auto-reset signal event and an optional registered thread-pool wait, and releases both
' when the object is disposed. Code that registers a wait on SignalHandle is expected to store the
' returned handle through RegisteredWaitHandle, so that CloseHandles can unregister it before the
' event is closed. Disposal sets the stopping flag only on an explicit Dispose call, releases both
' handles and marks the object disposed, and repeated calls do nothing.
Imports FenviNor.Log
Imports System.Threading

Public Class CvController
    Implements IDisposable

    Public Delegate Sub ControllerEventHandle(ByVal lpSender As Object, ByVal lpArgs As EventArgs)

    ''' <summary>
    ''' Null means no wait is registered, so UnregisterWaitHandle has nothing to undo.
    ''' </summary>
    Protected hdlRegisteredWait As RegisteredWaitHandle
    Protected hdlSignal As AutoResetEvent
    ''' <summary>
    ''' Set only when Dispose is called explicitly, so derived classes can read it to end their
    ''' processing.
    ''' </summary>
    Protected blStopping As Boolean = False
    Protected blDisposed As Boolean = False


#Region "Property"
    Public ReadOnly Property Disposed() As Boolean
        Get
            Return blDisposed
        End Get
    End Property

    Public Property RegisteredWaitHandle() As RegisteredWaitHandle
        Get
            Return hdlRegisteredWait
        End Get
        Set(ByVal value As RegisteredWaitHandle)
            hdlRegisteredWait = value
        End Set
    End Property

    Public ReadOnly Property SignalHandle() As AutoResetEvent
        Get
            Return hdlSignal
        End Get
    End Property
#End Region


    Sub New()
        hdlRegisteredWait = Nothing
        hdlSignal = New AutoResetEvent(False)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' The blDisposed guard makes a second call a no-op, and the handles are closed even when
    ''' disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.blDisposed Then
            If disposing Then
                'Set the flag for stopping the processing
                blStopping = True
            End If

            CloseHandles()

            'Release the referance to the resources
            hdlRegisteredWait = Nothing
            hdlSignal = Nothing

            'Set the disposed flag
            Me.blDisposed = True
        End If
    End Sub

    ''' <summary>
    ''' The wait is unregistered before the event is closed so that no registration is still bound
    ''' to the closed event. A ThreadAbortException is rethrown, and any other failure is logged and
    ''' swallowed.
    ''' </summary>
    Public Sub CloseHandles()
        UnregisterWaitHandle()
        'Close the signal handle in the normal way
        Try
            If hdlSignal IsNot Nothing Then
                hdlSignal.Close()
                hdlSignal = Nothing
            End If
        Catch lpThreadAbortEx As ThreadAbortException
            Throw
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while closing the signal handle.", "{F04DCF69-AB74-41db-BAF4-7BB933D36237}")
        End Try
    End Sub


    Protected Sub UnregisterWaitHandle()
        Try
            If hdlRegisteredWait IsNot Nothing Then
                ' Passing Nothing asks for no notification, so the call returns without waiting
                ' for callbacks that may still be running.
                hdlRegisteredWait.Unregister(Nothing)
                hdlRegisteredWait = Nothing
            End If
        Catch lpThreadAbortEx As ThreadAbortException
            Throw
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while unregistering the registered wait handle.", "{AD9AC98D-70C7-4fce-A71A-DC37A18A15A7}")
        End Try
    End Sub

End Class

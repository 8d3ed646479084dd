' Runs one media conversion on the controller's worker thread and relays the converter's progress,
' completion and abort as this controller's own events. Run builds the converter through the
' factory from the source, cache, checksum, location and media type properties, so these must be
' set before it starts. It keeps the converter in _currentConverter so StopConversion and
' LogFilePath can reach it, then blocks until the conversion finishes. A thread-pool wait on the
' converter's signal handle drives progress updates, while its finished and aborted events are
' forwarded and marked handled.
Imports System.Threading
Imports ElvaRia.Upload.Components.Conversion

Namespace Controller.Conversion
    Class CvMediaConverter
        Inherits Components.Controller.ThreadController
        Implements IServiceProvider

        Public Event ConversionProgressed As EventHandler
        Protected Overridable Sub OnConversionProgressed(ByVal e As EventArgs)
            RaiseEvent ConversionProgressed(Me, e)
        End Sub

        ''' <summary>
        ''' GetService consults only this container, so while it is Nothing every lookup returns
        ''' Nothing.
        ''' </summary>
        Private services As ComponentModel.Design.ServiceContainer

        Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            If services IsNot Nothing Then
                Return services.GetService(serviceType)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' For RegisterWaitForSingleObject, -1 is Timeout.Infinite, so the wait never times out and
        ''' every callback comes from the signal handle.
        ''' </summary>
        Const MEDIA_CONVERSION_TIMEOUT As Integer = -1

        ''' <summary>
        ''' Set by Run, read by StopConversion and LogFilePath, and cleared in Dispose.
        ''' </summary>
        Private _currentConverter As CvMediaConvertAlternative = Nothing
        ''' <summary>
        ''' Last value copied from converter.Progress, or 1 once the conversion has finished.
        ''' </summary>
        Private _currentProgress As Double = 0

        ''' <summary>
        ''' parentProvider is not stored, and services stays Nothing here.
        ''' </summary>
        Sub New(ByVal parentProvider As IServiceProvider)
            Me.SourceFileFilePath = String.Empty
            Me.DestinationFilePath = String.Empty
            Me.Tag = Nothing
            Me.Finished = False
            Me.MediaType = FenviNor.ClkPackage.ObjectType.Library
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Disposed check skips cleanup on a repeat call. Any failure during cleanup is
            ' swallowed so the base Dispose still runs.
            If Not MyBase.Disposed Then
                Try
                    _currentConverter = Nothing
                    If services IsNot Nothing Then
                        services.Dispose()
                    End If
                    services = Nothing
                Catch ex As Exception

                End Try
            End If

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Does nothing before Run has assigned a converter. An error from Stop is logged, not
        ''' thrown to the caller.
        ''' </summary>
        Sub StopConversion()
            Try
                If _currentConverter IsNot Nothing Then
                    _currentConverter.Stop()
                End If
            Catch ex As Exception
                Log.ServiceLog.RecordMessage(ex, , "{EDC45993-FBDE-47AF-A2CC-CF3F251A22C2}")
            End Try
        End Sub

        Public Property Tag As Object
        Public Property SourceFileFilePath As String
        Public Property LocalCacheRootDirPath As String
        Public Property ChapterChecksum As String
        Public Property Location As Upload.Components.Controller.Database.DataLocations
        Public Property SourceChapterInfo As String
        Public Property VideoRecordId As Integer
        Public Property DestinationFilePath As String
        Public Property Finished() As Boolean
        Public Property MediaType() As FenviNor.ClkPackage.ObjectType

        Public ReadOnly Property LogFilePath As String
            Get
                If _currentConverter IsNot Nothing Then
                    Return _currentConverter.LogFilePath
                End If
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property Progress() As Double
            Get
                Return _currentProgress
            End Get
        End Property

        ''' <summary>
        ''' Any exception from creating, starting or waiting on the converter is reported as
        ''' ProcedureAborted, with the exception inside a CvEventArgs, and is not rethrown.
        ''' </summary>
        Protected Overrides Sub Run(ByVal parameter As Object)
            Try
                OnProcedureStarted(EventArgs.Empty)

                Using converter As CvMediaConvertAlternative = CvMediaConvertFactory.CreateConverter(Me.SourceFileFilePath, Me.LocalCacheRootDirPath, Me.ChapterChecksum, Me.Location, 3, Me.MediaType)
                    _currentConverter = converter
                    Me.DestinationFilePath = converter.DestinationFilePath
                    converter.ProfileType = CaptureAndConvert.ApplicationSource.Uploader
                    ' With executeOnlyOnce False the wait stays registered, so each signal from
                    ' the converter runs the callback again and publishes a fresh progress value.
                    converter.RegisteredWaitHandle = ThreadPool.RegisterWaitForSingleObject(converter.SignalHandle, _
                         callBack:=AddressOf WaitForConversionSignalOrTimerCallback, _
                         state:=converter, millisecondsTimeOutInterval:=MEDIA_CONVERSION_TIMEOUT, _
                         executeOnlyOnce:=False)
                    AddHandler converter.ProcedureFinished, AddressOf converter_ProcedureFinished
                    AddHandler converter.ProcedureAborted, AddressOf converter_ProcedureAborted

                    converter.Start(True)
                    ' Blocks this worker until the converter completes; leaving the Using block
                    ' then disposes it.
                    converter.WaitForFinish()
                End Using
            Catch ex As Exception
                OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, ex))
            End Try
        End Sub

        Protected Overrides Sub OnProcedureStarted(ByVal e As System.EventArgs)
            MyBase.OnProcedureStarted(e)
        End Sub

        Protected Overrides Sub OnProcedureAborted(ByVal e As System.EventArgs)
            MyBase.OnProcedureAborted(e)
        End Sub

        Protected Overrides Sub OnProcedureFinished(ByVal e As System.EventArgs)
            MyBase.OnProcedureFinished(e)
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread, so ConversionProgressed is raised there and not on the
        ''' worker thread. A timeout aborts the converter, while a signal copies its progress and
        ''' announces it.
        ''' </summary>
        Private Sub WaitForConversionSignalOrTimerCallback(ByVal state As Object, ByVal timeout As Boolean)
            Dim converter As CvMediaConvertAlternative = Nothing
            Try
                converter = DirectCast(state, CvMediaConvertAlternative)

                If timeout Then
                    converter.Abort()
                Else
                    If converter IsNot Nothing Then
                        _currentProgress = converter.Progress
                        OnConversionProgressed(FenviNor.CvEventArgs.Empty)
                    End If
                End If
            Catch ex As Exception
                Log.ServiceLog.RecordMessage(ex, , "{03BCDF04-7ECA-4669-8BF0-E1C5DC8BD15A}")
            End Try
        End Sub

        Private Sub converter_ProcedureFinished(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim converter As CvMediaConvertAlternative = Nothing
            Try
                converter = DirectCast(sender, CvMediaConvertAlternative)
                ' Completion sets progress to 1 whatever value the converter last reported.
                _currentProgress = 1
                OnProcedureFinished(FenviNor.CvEventArgs.Empty)

            Catch ex As Exception
                Log.ServiceLog.RecordMessage(ex, , "{45472DA2-05F5-49E2-969C-F21CAC43A334}")
            Finally
                If converter IsNot Nothing Then
                    ' Set in Finally so the converter is marked handled even when a subscriber
                    ' throws.
                    converter.Handled = True
                End If
            End Try
        End Sub

        Private Sub converter_ProcedureAborted(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim converter As CvMediaConvertAlternative = Nothing
            Try
                converter = DirectCast(sender, CvMediaConvertAlternative)
                Dim ce As FenviNor.CvEventArgs = Nothing
                ' Subscribers always receive CvEventArgs: a plain EventArgs is replaced by one
                ' carrying a generic message and no exception.
                If TypeOf e Is FenviNor.CvEventArgs Then
                    ce = DirectCast(e, FenviNor.CvEventArgs)
                Else
                    ce = New FenviNor.CvEventArgs("Conversion is aborted", Nothing)
                End If
                OnProcedureAborted(ce)

            Catch ex As Exception
                Log.ServiceLog.RecordMessage(ex, , "{BF79BC22-11B8-450A-9010-3FDBAAC0FE32}")
            Finally
                If converter IsNot Nothing Then
                    converter.Handled = True
                End If
            End Try
        End Sub

    End Class
End Namespace

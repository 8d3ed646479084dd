' Runs one sync pass that converts and uploads library videos through two controllers, a
' conversion controller and an upload controller, which are created for the pass, registered in
' the shared service container and hooked to logging handlers. Run prepares sync state, starts
' conversion before upload, then blocks until the SignalHandle of every controller is set;
' StopControllerProcess sets it after stopping or aborting a controller. Only a pass that gets
' through the wait records the last sync time. Whatever the outcome, the finally step stops the
' controllers, detaches their handlers, disposes them and removes them from the container.
Imports System.Threading
Imports CaptureAndConvert
Imports FenviNor
Imports ElvaRia.Library.Api.Client.CvlsDatabaseAccess
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Accelerate.CvUploadLogic
Imports ElvaRia.Upload.Components.Controller
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Controller.HostEngine
Imports ElvaRia.Upload.Components.Data.Sync
Imports ElvaRia.Upload.Components.IO
Imports ElvaRia.Upload.Service.Controller.Conversion
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Controller.FileAccess
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Service.ServiceIPC
Imports ElvaRia.Data.Local
Imports ElvaRia.Tracking
Imports ElvaRia.License
Imports ElvaRia.Upload.Service.Update

Namespace Controller.SyncProcess
    Friend Class CvSyncProcessControllerHost
        Inherits CvProcessControllerHost

        ''' <summary>
        ''' Keeps the time of the last completed pass; Run writes it only after the wait and the
        ''' queue broadcast have succeeded.
        ''' </summary>
        Private syncData As New SyncData

        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New(parentProvider)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not Disposed Then
            End If
            MyBase.Dispose(disposing)
        End Sub


        ''' <summary>
        ''' Stops conversion before upload, then lets the base class stop; wait=True asks each
        ''' controller to Stop, False to Abort. Either way each controller's SignalHandle is then
        ''' set, so a Run blocked in WaitAll can go on.
        ''' </summary>
        Protected Overrides Sub StopProcedure(ByVal wait As Boolean)
            Try
                StopControllerProcess(Of CvConversionControllerSync)(wait)
                StopControllerProcess(Of CvUploadController)(wait)
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{F00B9984-9746-452F-AFCF-27B221379165}")
            End Try
            MyBase.StopProcedure(wait)
        End Sub

        ''' <summary>
        ''' Executes one whole pass on the calling thread. Ordinary exceptions are logged and turned
        ''' into a ProcedureAborted event instead of being thrown, while a thread abort raises the
        ''' event and is rethrown; in both cases the last sync time is not written.
        ''' </summary>
        Protected Overrides Sub Run()
            Dim controllers As List(Of CvController) = Nothing
            Try
                OnProcedureStarted(EventArgs.Empty)

                ' Sync state is prepared before any controller exists, so the controllers start
                ' against freshly initialized library info and cleared sync data.
                CvSyncState.GetSyncState().InitializeLibraryInfo()
                CvSyncState.GetSyncState().SyncClearData()

                CvEnvironmentAnalyst.AnalyzeUserAccount()

                'Create controllers 
                controllers = CreateControllers()

                'Get controller wait handles
                Dim waitHandles() As Threading.WaitHandle = GetWaitHandles(controllers)

                'Rebuild package upload queue
                CvProcedureInitializer.InitializeProcessingProcedure()

                'Start schedules
                StartHomeSyncSchedule()

                ' With two controllers there are two handles; the check only keeps WaitAll from
                ' being called with an empty array, which it rejects.
                If waitHandles IsNot Nothing AndAlso waitHandles.Length > 0 Then
                    ' Blocks with no timeout until every controller handle is set; a handle that
                    ' is never set keeps this pass, and its finally cleanup, waiting.
                    Threading.WaitHandle.WaitAll(waitHandles)
                End If

                ProcessingQueueBroadcaster.SendRecordQueueOrder()

                OnProcedureFinished(EventArgs.Empty)

                ' Reached only when nothing above threw, so a failed or aborted pass leaves the
                ' previous sync time in place.
                syncData.WriteLastSyncDateTimeUTC(DateTime.UtcNow)
            Catch exp As Threading.ThreadAbortException
                OnProcedureAborted(New CvEventArgs(Nothing, exp))
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{DE6AD93F-219A-4E9C-A5B6-9277A0F5BBBC}")
                OnProcedureAborted(New CvEventArgs(Nothing, ex))
            Finally
                ' Runs even when controllers is still Nothing because an earlier step failed;
                ' DisposeControllers then still unregisters whatever the container holds.
                DisposeControllers(controllers)
            End Try
        End Sub

        ''' <summary>
        ''' Each controller is registered under its exact concrete type, which lets RemoveService
        ''' find it later through controller.GetType(). The list order, conversion then upload, is
        ''' also the order of the wait handles.
        ''' </summary>
        Private Function CreateControllers() As List(Of CvController)
            Dim controllerList As New List(Of CvController)

            Dim converter As New CvConversionControllerSync(services)
            services.AddService(GetType(CvConversionControllerSync), converter)
            controllerList.Add(converter)

            Dim uploader As New CvUploadController(services)
            services.AddService(GetType(CvUploadController), uploader)
            controllerList.Add(uploader)

            ' Must follow both AddService calls, because RegisterControllers finds the controllers
            ' through GetService.
            RegisterControllers()

            Return controllerList
        End Function

        ''' <summary>
        ''' Conversion is started before upload. Any failure, including a controller missing from
        ''' the container, is logged and rethrown, so Run treats it as an aborted pass and never
        ''' reaches the wait.
        ''' </summary>
        Private Sub StartHomeSyncSchedule()
            Try
                Dim controller As CvConversionControllerSync = GetService(Of CvConversionControllerSync)()
                controller.Start(Nothing)
                ServiceLog.RecordMessage(, "Video (base 240p) conversion process started.", "{CC4BFDED-0817-4d40-A599-CD3F64DD3093}")

                Dim uploader As CvUploadController = GetService(Of CvUploadController)()
                uploader.Start(Nothing)
                ServiceLog.RecordMessage(, "Video (base 240p) upload process started.", "{AAF62200-D905-4dc4-B89D-8C7A2546F086}")
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred in starting up home schedule task. Task may not perform properly", "{09AA818B-37E1-415f-BF0C-C8826BED1787}")
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Sets or resets a controller's SignalHandle to release or re-arm the WaitAll in Run.
        ''' Returns True when the controller was found, and False when it is not registered or the
        ''' call failed, after logging the failure.
        ''' </summary>
        Private Function TrySetControllerSignalState(Of T As CvController)(ByVal signaled As Boolean) As Boolean
            Try
                Dim controller As T = GetService(Of T)()
                If controller IsNot Nothing Then
                    If signaled Then
                        controller.SignalHandle.Set()
                    Else
                        controller.SignalHandle.Reset()

                    End If
                    Return True
                End If
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{51B69A8A-D30E-4390-84E0-9487CDE1D6B5}")
            End Try
            Return False
        End Function


        'Event handlers
        Private Sub SyncConversionController_OnProcedureStarted(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        Private Sub SyncConversionController_OnProcedureAborted(ByVal sender As Object, ByVal e As EventArgs)
            Dim errMessage As String = Nothing
            Try
                ' Only a CvEventArgs that carries an exception gets the detailed message; any
                ' other args fall through to the generic line.
                If e IsNot Nothing AndAlso TypeOf (e) Is CvEventArgs Then
                    Dim evt As CvEventArgs = DirectCast(e, CvEventArgs)
                    If evt.Exception IsNot Nothing Then
                        errMessage = evt.Exception.Message()
                        ServiceLog.RecordMessage(evt.Exception, String.Format("Conversion process for file upload was aborted. Error: {0}", errMessage), "{2433421C-B281-4779-8ED8-147FBE4150BF}")
                        Return
                    End If
                End If
                ServiceLog.RecordMessage(, "Video conversion process was aborted.", "{FE3751D8-D1A2-437D-870A-BD0110B61EC0}")
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{ED569830-D0FF-412E-91C8-6FBFC17E7C9F}")
            End Try
        End Sub

        Private Sub SyncConversionController_OnProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
            ServiceLog.RecordMessage(, "Video conversion process completed.", "{0E55EA2F-CEFC-4C61-A9CE-8992A73CFDC3}")
        End Sub

        Private Sub FileUploadController_OnProcedureStarted(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        ''' <summary>
        ''' Vetoes an abort of the upload controller while the conversion controller is still
        ''' running: conversion Running=True gives Cancelled=True. Once conversion has stopped, or
        ''' is not registered, the abort goes ahead.
        ''' </summary>
        Private Sub FileUploadController_OnProcedureAborting(ByVal sender As Object, ByVal e As CvProcedureAbortingEventArgs)
            Dim conversionSync As CvConversionControllerSync = GetService(Of CvConversionControllerSync)()
            If conversionSync IsNot Nothing AndAlso conversionSync.Running Then
                e.Cancelled = True
            Else
                e.Cancelled = False
            End If
        End Sub

        Private Sub FileUploadController_OnProcedureAborted(ByVal sender As Object, ByVal e As EventArgs)
            Dim errMessage As String = Nothing
            If e IsNot Nothing AndAlso TypeOf (e) Is CvEventArgs Then
                Dim evt As CvEventArgs = DirectCast(e, CvEventArgs)
                If evt.Exception IsNot Nothing Then
                    errMessage = evt.Exception.Message()
                    ServiceLog.RecordMessage(evt.Exception, String.Format("Video upload process was aborted. Error: {0}", errMessage), "{AC3BE630-9B28-442F-BD2F-14B4005DB1CA}")
                    Return
                End If
            End If
            ServiceLog.RecordMessage(, "Video upload process was aborted.", "{BDEFA1F6-8ED0-4615-ABFD-22A1E8A9E2F6}")
        End Sub

        Private Sub FileUploadController_OnProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
            ServiceLog.RecordMessage(, "Video upload process completed.", "{878405DD-C6ED-4B38-8E62-62F91EEAC91D}")
        End Sub

        ''' <summary>
        ''' Handlers attach to the instances the container holds right now; UnregisterControllers
        ''' must find those same instances to detach them.
        ''' </summary>
        Private Sub RegisterControllers()
            'Sync Convert process event handlers
            Dim chSync As CvConversionControllerSync = GetService(Of CvConversionControllerSync)()
            If chSync IsNot Nothing Then
                AddHandler chSync.ProcedureStarted, AddressOf SyncConversionController_OnProcedureStarted
                AddHandler chSync.ProcedureAborted, AddressOf SyncConversionController_OnProcedureAborted
                AddHandler chSync.ProcedureFinished, AddressOf SyncConversionController_OnProcedureFinished
            End If

            'File Upload process event handlers
            Dim trFileUp As CvUploadController = GetService(Of CvUploadController)()
            If trFileUp IsNot Nothing Then
                AddHandler trFileUp.ProcedureStarted, AddressOf FileUploadController_OnProcedureStarted
                AddHandler trFileUp.ProcedureAborting, AddressOf FileUploadController_OnProcedureAborting
                AddHandler trFileUp.ProcedureAborted, AddressOf FileUploadController_OnProcedureAborted
                AddHandler trFileUp.ProcedureFinished, AddressOf FileUploadController_OnProcedureFinished
            End If

        End Sub

        ''' <summary>
        ''' Each controller is stopped with wait=True, which also sets its SignalHandle, before its
        ''' handlers are removed.
        ''' </summary>
        Private Sub UnregisterControllers()
            'Unregister event handlers for sync convert process
            Dim chSync As CvConversionControllerSync = GetService(Of CvConversionControllerSync)()
            If chSync IsNot Nothing Then
                Me.StopControllerProcess(Of CvConversionControllerSync)(True)
                RemoveHandler chSync.ProcedureStarted, AddressOf SyncConversionController_OnProcedureStarted
                RemoveHandler chSync.ProcedureAborted, AddressOf SyncConversionController_OnProcedureAborted
                RemoveHandler chSync.ProcedureFinished, AddressOf SyncConversionController_OnProcedureFinished
            End If


            'Unregister event handlers for file upload process
            Dim flUp As CvUploadController = GetService(Of CvUploadController)()
            If flUp IsNot Nothing Then
                Me.StopControllerProcess(Of CvUploadController)(True)
                RemoveHandler flUp.ProcedureStarted, AddressOf FileUploadController_OnProcedureStarted
                RemoveHandler flUp.ProcedureAborting, AddressOf FileUploadController_OnProcedureAborting
                RemoveHandler flUp.ProcedureAborted, AddressOf FileUploadController_OnProcedureAborted
                RemoveHandler flUp.ProcedureFinished, AddressOf FileUploadController_OnProcedureFinished
            End If
        End Sub

        ''' <summary>
        ''' Yields one handle per controller, in list order; the list must not be Nothing.
        ''' </summary>
        Private Function GetWaitHandles(ByVal controllerList As List(Of CvController)) As Threading.WaitHandle()
            Dim handleList As New List(Of Threading.WaitHandle)
            For Each controller As CvController In controllerList
                handleList.Add(controller.SignalHandle)
            Next
            Return handleList.ToArray
        End Function


        ''' <summary>
        ''' Does nothing when T is not registered. After Stop or Abort the SignalHandle is set
        ''' regardless, so waiters are released even if the controller never signals by itself.
        ''' Errors are logged and not rethrown.
        ''' </summary>
        Private Sub StopControllerProcess(Of T As {IProcedureController, CvController})(ByVal wait As Boolean)
            Try
                Dim serviceType As Type = GetType(T)
                Dim controller As T = GetService(Of T)()
                If controller IsNot Nothing Then
                    If wait Then
                        controller.Stop()
                    Else
                        controller.Abort()
                    End If
                    controller.SignalHandle.Set()
                End If
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{DDABB4BA-851D-4489-8AA9-8718B1435C49}")
            End Try

        End Sub



        ''' <summary>
        ''' Unregistering comes first because it finds the controllers through the container;
        ''' removing them first would leave the handlers attached and the controllers unstopped.
        ''' </summary>
        Private Sub DisposeControllers(ByVal controllerList As List(Of CvController))
            UnregisterControllers()
            Try
                If controllerList Is Nothing OrElse controllerList.Count = 0 Then
                    Return
                End If
                For Each controller As CvController In controllerList
                    RemoveService(controller.GetType())
                Next
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{000F65BA-56D7-4F6F-A1CB-7FD157EF4744}")
            End Try

        End Sub

        ''' <summary>
        ''' A service whose Dispose throws is still removed from the container, after the failure is
        ''' logged.
        ''' </summary>
        Private Sub RemoveService(ByVal serviceType As Type)
            Dim serviceObject As Object = services.GetService(serviceType)
            If serviceObject IsNot Nothing Then
                If TypeOf (serviceObject) Is IDisposable Then
                    Try
                        DirectCast(serviceObject, IDisposable).Dispose()
                    Catch ex As Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, , "{00E4BCDF-CF13-4A13-B5C2-8EBBAEF1692A}")
                    End Try
                End If
                services.RemoveService(serviceType)
            End If
        End Sub

    End Class
End Namespace

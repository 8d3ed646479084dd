' Runs one local cache-conversion pass for a host whose own service container holds the conversion
' configuration and the status updater. Run builds the conversion controller only when the account
' has the CvHome flag, and CreateControllers attaches its event handlers. Run then fills the
' record processing order, starts the controller and blocks until every controller's signal handle
' is set. Afterwards it clears the shared cache record order and broadcasts the queue order. In
' every case Run unregisters the handlers and removes and disposes the controllers, so each run
' builds fresh ones. StopProcedure stops or aborts the controller and sets its handle, which
' releases the wait in Run.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Log


Namespace Controller.CacheProcess

    Friend Class CvCacheProcessControllerHost
        Inherits CvProcessControllerHost

        ''' <summary>
        ''' The status updater receives this host as its provider, so it resolves services through
        ''' the host rather than from the shared container.
        ''' </summary>
        Public Sub New(parentProvider As IServiceProvider)
            MyBase.New(parentProvider)

            Dim config As New CvConversionConfiguration()
            Me.services.AddService(GetType(CvConversionConfiguration), config)

            Dim statusUpdater As New DatabaseAccess.CvHomeStatusUpdater(Me)
            Me.services.AddService(GetType(ElvaRia.Upload.Service.Controller.DatabaseAccess.CvHomeStatusUpdater), statusUpdater)
        End Sub

#Region "IDisposable Support"

        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me.Disposed Then
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region

        ''' <summary>
        ''' A wait value of True requests Stop and False requests Abort. Thread aborts propagate,
        ''' while other errors are logged so that the base StopProcedure still runs.
        ''' </summary>
        Protected Overrides Sub StopProcedure(wait As Boolean)
            Try
                Me.StopControllerProcess(Of Controller.Conversion.CvConversionControllerLocal)(wait)
            Catch ex1 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{F00B9984-9746-452F-AFCF-27B221379165}")
            End Try
            MyBase.StopProcedure(wait)
        End Sub

        Protected Overrides Sub Run()
            Dim controllerList As List(Of FenviNor.CvController) = Nothing
            Try
                ' Raised before anything else, so every later failure ends in ProcedureAborted
                ' instead of ProcedureFinished.
                Me.OnProcedureStarted(EventArgs.Empty)

                '2. Create Controllers.
                controllerList = CreateControllers()
                '2.5 Get Wait Handles.
                Dim waitHandleList As Threading.WaitHandle() = GetWaitHandles(controllerList)

                '3 Initialize Process Order.
                Me.InitializeProcessOrder()

                '4. Start Cache Process.
                Me.StartCacheProcess()

                '5. Wait All controllers to Finish.
                If waitHandleList IsNot Nothing AndAlso waitHandleList.Length > 0 Then
                    ' WaitAll throws on an empty array, hence the length check. The call returns
                    ' once every handle is signalled, and StopControllerProcess sets the handle,
                    ' so a stop request also ends this wait.
                    Threading.WaitHandle.WaitAll(waitHandleList)
                End If

                '6. Reset Record Order Finished.
                CvSyncState.GetSyncState().CacheRecordOrder.Clear()

                ' Notify the UI to refresh control status.
                ServiceIPC.ProcessingQueueBroadcaster.SendRecordQueueOrder()

                Me.OnProcedureFinished(EventArgs.Empty)
            Catch ex1 As Threading.ThreadAbortException
                ' A thread abort raises ProcedureAborted and is rethrown. Any other exception is
                ' logged, raises ProcedureAborted and is then swallowed, so Run returns normally.
                Me.OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, ex1))
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{7254D1D8-65E5-4283-AC5B-F3E9C6B682B8}")
                Me.OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, ex))
            Finally
                ' Runs even after an abort. controllerList is still Nothing if CreateControllers
                ' failed, and DisposeControllers allows for that, but it still detaches the
                ' handlers.
                DisposeControllers(controllerList)
            End Try
        End Sub

        ''' <summary>
        ''' Acts only when the conversion configuration has changed. Records are reset before the
        ''' new configuration is saved, so if the reset throws, the change is still detected and the
        ''' reset is retried on the next call.
        ''' </summary>
        Private Sub UpdateRecordStatus()
            Dim config As CvConversionConfiguration = Me.GetService(Of CvConversionConfiguration)()
            If config.IsConversionConfigurationChanged() Then
                Dim statusUpdater As ElvaRia.Upload.Service.Controller.DatabaseAccess.CvHomeStatusUpdater =
                    Me.GetService(Of ElvaRia.Upload.Service.Controller.DatabaseAccess.CvHomeStatusUpdater)()
                statusUpdater.ResetRecordsWithDvrErrorFlag()
                config.SaveCurrentConversionConfiguration()
            End If
        End Sub

        ''' <summary>
        ''' Fills the processing order for the CvHome account type. Run calls this before
        ''' StartCacheProcess, and the Using block disposes the initializer afterwards.
        ''' </summary>
        Private Sub InitializeProcessOrder()
            Using stInitializer As New Service.Controller.DatabaseAccess.CvSyncStateInitializer(Me)
                stInitializer.PopulateRecordProcessingOrder(ElvaRia.Upload.Components.AccountType.CvHome)
            End Using
        End Sub

        ''' <summary>
        ''' The controller exists in the host services only if CreateControllers registered it.
        ''' Without it, this logs a message, the wait list is empty and Run goes straight on to
        ''' clear the order.
        ''' </summary>
        Private Sub StartCacheProcess()
            Dim localConversionController As Controller.Conversion.CvConversionControllerLocal = Me.GetService(Of Controller.Conversion.CvConversionControllerLocal)()
            If localConversionController IsNot Nothing Then
                localConversionController.Start(Nothing)
            Else
                RecordMessage(Nothing, "Unable to start the local cache conversion process.", "{0E0AEA19-CE72-4384-9E04-A364A030862D}")
            End If
        End Sub

        ''' <summary>
        ''' Clears the global caching files when the controller starts. Errors are swallowed, so a
        ''' failed cleanup never escapes the event.
        ''' </summary>
        Private Sub LocalConversionController_OnProcedureStarted(sender As Object, e As EventArgs)
            Try
                Controller.SyncProcess.CvCleaner.CleanGlobalFilesInCaching()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Logs the exception's message when the arguments are CvEventArgs carrying an exception,
        ''' and a generic message otherwise. Failures while logging are swallowed.
        ''' </summary>
        Private Sub LocalConversionController_OnProcedureAborted(sender As Object, e As EventArgs)
            Try
                If e IsNot Nothing AndAlso TypeOf (e) Is FenviNor.CvEventArgs Then
                    Dim cvEvent As FenviNor.CvEventArgs = CType(e, FenviNor.CvEventArgs)
                    If cvEvent.Exception IsNot Nothing Then
                        Dim msg As String = cvEvent.Exception.Message
                        RecordMessage(cvEvent.Exception, String.Format("Conversion process for ElvaRia Online cache is aborted. Error: {0}", msg), "{0FC77FF9-83CA-4AFD-9121-097D6CA078F8}")
                        Return
                    End If
                End If
                RecordMessage(Nothing, "Caching process was aborted.", "{3519036A-6855-4A7A-B27A-A2A769C076F5}")
            Catch ex As Exception
            End Try
        End Sub

        Private Sub LocalConversionController_OnProcedureFinished(sender As Object, e As EventArgs)
            RecordMessage(Nothing, "Caching process for cache finished.", "{EBB7BC27-400C-49EB-806C-B0F3C47039DF}")
        End Sub

        ''' <summary>
        ''' CreateControllers calls this after the controller is registered, so the lookup finds it.
        ''' When the controller is absent, no handlers are attached.
        ''' </summary>
        Private Sub RegisterControllers()
            Try
                Dim localConversionController As Controller.Conversion.CvConversionControllerLocal = Me.GetService(Of Controller.Conversion.CvConversionControllerLocal)()
                If localConversionController IsNot Nothing Then
                    AddHandler localConversionController.ProcedureStarted, AddressOf LocalConversionController_OnProcedureStarted
                    AddHandler localConversionController.ProcedureAborted, AddressOf LocalConversionController_OnProcedureAborted
                    AddHandler localConversionController.ProcedureFinished, AddressOf LocalConversionController_OnProcedureFinished
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Stops the controller with wait set to True before detaching the handlers.
        ''' DisposeControllers calls this first, so the handlers are gone before the controllers are
        ''' removed.
        ''' </summary>
        Private Sub UnregisterControllers()
            Try
                Dim localConversionController As Controller.Conversion.CvConversionControllerLocal = Me.GetService(Of Controller.Conversion.CvConversionControllerLocal)()
                If localConversionController IsNot Nothing Then
                    Me.StopControllerProcess(Of Controller.Conversion.CvConversionControllerLocal)(True)
                    RemoveHandler localConversionController.ProcedureStarted, AddressOf LocalConversionController_OnProcedureStarted
                    RemoveHandler localConversionController.ProcedureAborted, AddressOf LocalConversionController_OnProcedureAborted
                    RemoveHandler localConversionController.ProcedureFinished, AddressOf LocalConversionController_OnProcedureFinished
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Returns one handle per controller, in list order. controllerList must not be Nothing.
        ''' </summary>
        Private Function GetWaitHandles(controllerList As List(Of FenviNor.CvController)) As Threading.WaitHandle()
            Dim waitHandleList As New List(Of Threading.WaitHandle)
            For Each c As FenviNor.CvController In controllerList
                waitHandleList.Add(c.SignalHandle)
            Next
            Return waitHandleList.ToArray()
        End Function

        ''' <summary>
        ''' T must be both an IProcedureController and a CvController, and it is resolved from the
        ''' host services by its type. When nothing is registered, the call does nothing, and any
        ''' error is only written to the console.
        ''' </summary>
        Private Sub StopControllerProcess(Of T As {Components.Controller.IProcedureController, FenviNor.CvController})(wait As Boolean)
            Try
                Dim controllerType As Type = GetType(T)
                Dim controllers As T = Me.GetService(Of T)()
                If controllers IsNot Nothing Then
                    If wait Then
                        controllers.Stop()
                    Else
                        controllers.Abort()
                    End If

                    ' Setting the handle after Stop or Abort releases WaitAll in Run even if the
                    ' controller never signals it itself.
                    controllers.SignalHandle.Set()
                End If
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Each controller is removed under its runtime type, which matches the type it was
        ''' registered under because CreateControllers constructs exactly that type.
        ''' </summary>
        Private Sub DisposeControllers(controllerList As List(Of FenviNor.CvController))
            Me.UnregisterControllers()
            Try
                If controllerList Is Nothing OrElse controllerList.Count = 0 Then
                    Return
                End If
                For Each c As FenviNor.CvController In controllerList
                    Me.RemoveService(c.GetType())
                Next
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Disposes the service if it is disposable and ignores any failure except a thread abort.
        ''' The service is then removed whether or not disposal succeeded.
        ''' </summary>
        Private Sub RemoveService(serviceType As Type)
            Dim svc As Object = Me.services.GetService(serviceType)
            If svc IsNot Nothing Then
                If TypeOf (svc) Is IDisposable Then
                    Try
                        DirectCast(svc, IDisposable).Dispose()
                    Catch ex1 As Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                    End Try
                End If
                Me.services.RemoveService(serviceType)
            End If
        End Sub

        Private Function CreateControllers() As List(Of FenviNor.CvController)
            '2. Create Controllers and initialize remote processing.
            Dim accountInfo As CvSyncState = CvSyncState.GetSyncState()
            Dim userType As Components.AccountType = libInfo.HomeUser.CurrentUserType

            Dim controllerList As New List(Of FenviNor.CvController)
            '2a. Create Local Conversion Controller.
            If (userType And Components.AccountType.CvHome) > 0 Then
                Dim localConversionController As New Controller.Conversion.CvConversionControllerLocal(Me)
                Me.services.AddService(GetType(Controller.Conversion.CvConversionControllerLocal), localConversionController)
                controllerList.Add(localConversionController)
            End If

            '2b. Register Controllers Handling.
            RegisterControllers()

            Return controllerList
        End Function

    End Class

End Namespace

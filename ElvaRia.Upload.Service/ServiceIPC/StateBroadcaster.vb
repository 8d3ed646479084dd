' Holds the tracking provider through which the broadcaster classes publish state to other
' processes over .NET Remoting IPC. BeginBroadcast finds the IPC URL of the registered remote
' tracks manager, gets a manager for that URL and creates a provider from it. Send then assigns
' each value to the provider under a key. EndBroadcast disposes the provider and the manager and
' then unregisters the IPC channel. Send returns False until BeginBroadcast has created a
' provider, so broadcasting must begin before any state is sent.
Imports ElvaRia.Tracking
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports ElvaRia.Upload.Components.IPC.ServiceIPC

Namespace ServiceIPC
   Friend Class StateBroadcaster

      ''' <summary>
      ''' This is the shared instance used by the broadcaster classes, created when the type loads.
      ''' A replacement starts with no provider, so Send on it returns False until its own
      ''' BeginBroadcast runs.
      ''' </summary>
      Public Shared Property DefaultBroadcaster() As StateBroadcaster
         Get
            Return _DefaultBroadcaster
         End Get
         Set(ByVal value As StateBroadcaster)
            _DefaultBroadcaster = value
         End Set
      End Property
      Private Shared _DefaultBroadcaster As StateBroadcaster = New StateBroadcaster

      Private trkMgr As ElvaRia.Tracking.TracksManager
      Private trkProvider As ElvaRia.Tracking.ITrackProvider

      Public Sub BeginBroadcast()
         Try
            ' If a provider already exists the call does nothing, so calling it twice does not
            ' create a second provider.
            If trkProvider IsNot Nothing Then Return

            Dim ipcUri As String = GetServiceIpcUri()
            ' When no remote tracks manager is registered the URL is empty and nothing is created,
            ' so Send keeps returning False.
            If Not String.IsNullOrEmpty(ipcUri) Then
               trkMgr = TracksManagerAccessor.Default.GetManager(ipcUri)
               trkProvider = trkMgr.CreateProvider("Service", "ElvaRiaOnline", Nothing)
            End If
         Catch ex As System.Threading.ThreadAbortException
            Throw
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, Nothing, "{B28FF177-1E1A-4E2D-9543-CCB2048CB9C8}")
         End Try
      End Sub

      Public Sub EndBroadcast()
         Try
            ' The provider is disposed before the manager that created it, and each field is
            ' cleared so that a later BeginBroadcast can start over.
            If trkProvider IsNot Nothing Then
               trkProvider.Dispose()
               trkProvider = Nothing
            End If
            If trkMgr IsNot Nothing Then
               trkMgr.Dispose()
               trkMgr = Nothing
            End If

            ' This runs even when neither object existed, and removes the channel registered under
            ' the name "Ipc" from this process.
            UnregisterChannel()
         Catch ex As System.Threading.ThreadAbortException
            Throw
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, Nothing, "{B6B37DEF-B8B4-4842-8B27-907042D80266}")
         End Try
      End Sub

      Public Function Send(ByVal valueKeyName As String, ByVal newValue As ServiceState) As Boolean
         Try
            ' False comes back for an empty key, before BeginBroadcast has succeeded, or when the
            ' assignment throws. Only a thread abort escapes to the caller.
            If Not String.IsNullOrEmpty(valueKeyName) AndAlso trkProvider IsNot Nothing Then
               trkProvider(valueKeyName) = newValue
               Return True
            Else
               Return False
            End If
         Catch ex As System.Threading.ThreadAbortException
            Throw
         Catch ex As Exception
            Return False
         End Try
      End Function

      Private Shared Function GetServiceIpcUri() As String
         Dim pcServerUri As String = Nothing
         Dim pcEndpointUri As String = Nothing

         ' Takes the object URI of the first registered well-known service whose type is
         ' RemoteTracksManager.
         For Each entry As System.Runtime.Remoting.WellKnownServiceTypeEntry In System.Runtime.Remoting.RemotingConfiguration.GetRegisteredWellKnownServiceTypes
            If entry.ObjectType Is GetType(ElvaRia.Tracking.RemoteTracksManager) Then
               pcEndpointUri = entry.ObjectUri
               Exit For
            End If
         Next

         If String.IsNullOrEmpty(pcEndpointUri) Then Return Nothing

         ' If no channel is registered as "Ipc", GetChannel yields Nothing and the call below
         ' throws; BeginBroadcast catches that and logs it. When the channel reports no URLs, the
         ' result is Nothing.
         Dim ipc As IpcChannel = CType(System.Runtime.Remoting.Channels.ChannelServices.GetChannel("Ipc"), IpcChannel)
         Dim allUri As String() = ipc.GetUrlsForUri(pcEndpointUri)
         If allUri IsNot Nothing AndAlso allUri.Length > 0 Then
            pcServerUri = allUri(0)
         End If

         Return pcServerUri
      End Function

      Private Shared Sub UnregisterChannel()
         Try
            ' Errors, such as no channel being registered as "Ipc", are written only to the
            ' console and are not rethrown.
            System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(CType(System.Runtime.Remoting.Channels.ChannelServices.GetChannel("Ipc"), IpcChannel))
         Catch ex As System.Threading.ThreadAbortException
            Throw
         Catch ex As Exception
            Console.WriteLine(ex.ToString)
         End Try
      End Sub

   End Class
End Namespace

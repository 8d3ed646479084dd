''' <summary>
''' This class contains the information regarding how non-COM native RCW components can access the Library's COM components
''' </summary>
''' <remarks></remarks>
Friend Class LibraryServiceProviders

#Region "Constants"
    Public Const LIBRARY_COMPONENT_SERVICE_PROVIDER_KEY As String = "{D1ACA5EE-031C-41FD-99D4-7F83E547BEC1}"
#End Region

#Region "Private fields"
    ''' <summary>
    ''' All three methods acquire and return this same token around their dictionary access, so they
    ''' share one guard over serviceProviders.
    ''' </summary>
    Private Shared dataAccessToken As Integer = 0
    Private Shared serviceProviders As New Dictionary(Of String, IServiceProvider)
#End Region

    ''' <summary>
    ''' Returns Nothing for an unknown key. Access is returned in Finally even on the early Return
    ''' or an exception.
    ''' </summary>
    Public Shared Function GetServiceProvider(ByVal key As String) As IServiceProvider

        Try

            Global.ElvaRia.Upload.Components.ThreadSafeAccessor.AcquireAccess(dataAccessToken)

            If serviceProviders.ContainsKey(key) Then
                Return serviceProviders.Item(key)
            Else
                Return Nothing
            End If

        Finally

            Global.ElvaRia.Upload.Components.ThreadSafeAccessor.ReturnAccess(dataAccessToken)

        End Try
    End Function

    ''' <summary>
    ''' A duplicate key throws instead of replacing the stored provider, and Finally still returns
    ''' access.
    ''' </summary>
    Public Shared Sub AddServiceProvider(ByVal key As String, ByVal parentProvider As IServiceProvider)

        Try

            Global.ElvaRia.Upload.Components.ThreadSafeAccessor.AcquireAccess(dataAccessToken)

            If serviceProviders.ContainsKey(key) Then
                Throw New Exception("Key already exists.")
            Else
                serviceProviders.Add(key, parentProvider)
            End If

        Finally

            Global.ElvaRia.Upload.Components.ThreadSafeAccessor.ReturnAccess(dataAccessToken)

        End Try
    End Sub

    ''' <summary>
    ''' Removing a key that is absent does nothing.
    ''' </summary>
    Public Shared Sub RemoveServiceProvider(ByVal key As String)

        Try

            Global.ElvaRia.Upload.Components.ThreadSafeAccessor.AcquireAccess(dataAccessToken)

            ' A Nothing key makes ContainsKey throw ArgumentNullException in all three methods,
            ' after which Finally returns access.
            If serviceProviders.ContainsKey(key) Then
                serviceProviders.Remove(key)
            End If

        Finally

            Global.ElvaRia.Upload.Components.ThreadSafeAccessor.ReturnAccess(dataAccessToken)

        End Try
    End Sub

End Class

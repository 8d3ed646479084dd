' Base for the library database controllers. Each instance creates its own database handle on the
' library's database path and its own service container chained to the caller's provider.
' Subclasses choose read-only or writable access through the constructor and use hdlDbConn for
' queries and updates. Dispose releases the handle and the container once, ignoring errors from
' either.
Namespace Controller.DatabaseAccess
    Friend Class CvDatabaseController
        Implements IDisposable, IServiceProvider

        Protected services As System.ComponentModel.Design.ServiceContainer

        ' To detect redundant calls.
        Protected blDisposed As Boolean

        ' The database control handle.
        Protected hdlDbConn As FenviNor.Database

        ' The library info.
        Protected libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo

#Region "IServiceProvider Support"
        Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            If services IsNot Nothing Then
                Return services.GetService(serviceType)
            Else
                Return Nothing
            End If
        End Function
#End Region

        Public ReadOnly Property Disposed() As Boolean
            Get
                Return blDisposed
            End Get
        End Property

        Public Sub New(ByVal databaseReadonly As Boolean, ByVal parentProvider As IServiceProvider)
            Me.blDisposed = False
            ' libInfo is a field initializer, so it is already set when this line runs and
            ' supplies DatabasePath to the new handle.
            hdlDbConn = New FenviNor.Database() With {.IsReadOnly = databaseReadonly, .DataSource = libInfo.DatabasePath}
            services = New System.ComponentModel.Design.ServiceContainer(parentProvider)
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' blDisposed turns repeat calls into no-ops, and the Disposed property exposes it. The
            ' handle is released before the container, and a failure in one does not stop the
            ' other.
            If Not blDisposed Then
                Try
                    hdlDbConn.Dispose()
                Catch
                End Try

                Try
                    services.Dispose()
                Catch
                End Try

                blDisposed = True
            End If
        End Sub

#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean).
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace

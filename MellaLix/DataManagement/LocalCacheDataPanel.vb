' A panel that moves the local cache directory to a folder the user picks, using a
' LocalCacheRelocationController obtained from the parent service provider. InitializeServices
' must run first: it creates the service container, subscribes to the controller's started,
' completed and aborted events, and shows the current path. The relocate button both starts and
' stops a run, depending on the controller's Running flag. Each state change goes through
' UpdateControls, which sets both buttons. The completed event writes the new path back into
' LibraryInfo.LocalCacheDirPath.
Option Explicit On
Option Strict On

Imports System.ComponentModel.Design
Imports System.IO
Imports ElvaRia.Cache.Manager
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api.Common
Imports ElvaRia.Library.Components
Imports ElvaRia.Upload.Components.IServiceProviderExtension

Namespace DataManagement
Friend Class LocalCacheDataPanel
    Implements IServiceProvider

    ''' <summary>
    ''' Captions for the relocate button, one per state that UpdateControls can show.
    ''' </summary>
    Private Const ACTION_DEFAULT_TEXT As String = "Relocate Data"
    Private Const ACTION_PERFORMING_TEXT As String = "Relocating..."
    Private Const ACTION_STOP_TEXT As String = "Stop Relocating"
    Private Const ACTION_STOPPING_TEXT As String = "Stopping..."

    ''' <summary>
    ''' Stays Nothing until InitializeServices runs, so until then GetService returns Nothing for
    ''' every type.
    ''' </summary>
    Private services As ServiceContainer


    ''' <summary>
    ''' Get service by the specified type from contained service provider.
    ''' </summary>
    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
        If Me.services Is Nothing Then
            Return Nothing
        End If

        Return Me.services.GetService(serviceType)
    End Function

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Handlers are removed before the container is disposed, because the controller is looked up
    ''' through that container.
    ''' </summary>
    Private Sub ReleaseResources()
        Dim localCacheRelocationCtrl = Me.GetService(Of LocalCacheRelocationController)()

        If localCacheRelocationCtrl IsNot Nothing Then
            RemoveHandler localCacheRelocationCtrl.ProcedureStarted, AddressOf Me.localCacheRelocationCtrl_ProcedureStarted
            RemoveHandler localCacheRelocationCtrl.ProcedureCompleted, AddressOf Me.localCacheRelocationCtrl_ProcedureCompleted
            RemoveHandler localCacheRelocationCtrl.ProcedureAborted, AddressOf localCacheRelocationCtrl_ProcedureAborted
        End If

        If Me.services IsNot Nothing Then
            Me.services.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Must be called before the relocate button is clicked, because btnRelocate_Click reads the
    ''' controller's Running property without a null check.
    ''' </summary>
    Public Sub InitializeServices(ByVal parentProvider As System.IServiceProvider)
        ' A ServiceContainer built on a parent passes lookups it cannot satisfy itself to that
        ' parent, which is how the controller is found here.
        Me.services = New ServiceContainer(parentProvider)

        Dim localCacheRelocationCtrl = Me.GetService(Of LocalCacheRelocationController)()

        ' These subscriptions are the only path by which the panel returns to the idle or stop
        ' state after a run starts.
        AddHandler localCacheRelocationCtrl.ProcedureStarted, AddressOf Me.localCacheRelocationCtrl_ProcedureStarted
        AddHandler localCacheRelocationCtrl.ProcedureCompleted, AddressOf Me.localCacheRelocationCtrl_ProcedureCompleted
        AddHandler localCacheRelocationCtrl.ProcedureAborted, AddressOf localCacheRelocationCtrl_ProcedureAborted

        Me.txtLocalCacheDirPath.Text = LibraryInfo.LocalCacheDirPath
    End Sub

    ''' <summary>
    ''' Returns normally only when the path is non-empty, exists, and does not share a root with the
    ''' current cache path. Otherwise it throws, and callers turn the exception into a message box.
    ''' </summary>
    Private Sub VerifyNewLocalCacheDirPath(ByVal newDirPath As String)
        If String.IsNullOrEmpty(newDirPath) Then
            Throw New NullReferenceException("Local cache directory path cannot be empty.")
        End If

        If Not Directory.Exists(newDirPath) Then
            Throw New DirectoryNotFoundException("Local cache diretory cannot be found.")
        End If

        Dim oldLocalCacheDirPath = LibraryInfo.LocalCacheDirPath

        ' Only compared when both paths are rooted. For example, a current path of C:\Cache and a
        ' new path of c:\Other both have root C:\, so the second is rejected even though the
        ' folders differ.
        If Path.IsPathRooted(oldLocalCacheDirPath) AndAlso Path.IsPathRooted(newDirPath) Then
            Dim oldLocalCacheRootDir = Path.GetPathRoot(oldLocalCacheDirPath)
            Dim newDirRootDir = Path.GetPathRoot(newDirPath)

            If String.Compare(oldLocalCacheRootDir, newDirRootDir, True) = 0 Then
                Throw New ArgumentException("The selected location is the same as your current local cache location.")
            End If
        End If
    End Sub

    Private Function IsLocalCacheDirInTheSameLocation(ByVal oldLocalCacheDirPath As String, ByVal newLocalCacheDirPath As String) As Boolean
        If Path.IsPathRooted(oldLocalCacheDirPath) AndAlso _
            Path.IsPathRooted(newLocalCacheDirPath) Then

            Dim oldLocalCacheRootDir = Path.GetPathRoot(oldLocalCacheDirPath)
            Dim newDirRootDir = Path.GetPathRoot(newLocalCacheDirPath)

            If String.Compare(oldLocalCacheRootDir, newDirRootDir, True) = 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled or the chosen folder fails verification, after
    ''' the error has already been shown.
    ''' </summary>
    Private Function SelectNewLocalCacheDirPath() As String
        Using diag As New FolderBrowserDialog()
            diag.Description = "Please select a new location for local cache data."

            If diag.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim newDirPath = diag.SelectedPath

                Try
                    VerifyNewLocalCacheDirPath(newDirPath)
                    Return newDirPath
                Catch ex As Exception
                    Me.ShowErrorMessage(ex)
                End Try
            End If
        End Using

        Return Nothing
    End Function

    Private Sub btnBrowseDirPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowseDirPath.Click
        Dim newDirPath = Me.SelectNewLocalCacheDirPath()

        ' If the dialog was cancelled or verification failed, the text box keeps its previous
        ' value.
        If Not String.IsNullOrEmpty(newDirPath) Then
            Me.txtLocalCacheDirPath.Text = newDirPath
        End If
    End Sub

    ''' <summary>
    ''' A single button toggles the run: it stops the run while the controller reports Running and
    ''' starts one otherwise.
    ''' </summary>
    Private Sub btnRelocate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRelocate.Click
        If Me.GetService(Of LocalCacheRelocationController).Running Then

            Me.StopRelocating()
        Else
            Me.StartRelocating()
        End If
    End Sub

    Private Sub ShowErrorMessage(ByVal ex As Exception)
        ' The {0}{0} places a blank line between the fixed heading and the exception message.
        Dim errorMsg = String.Format("Error occurred while setting local cache directory.{0}{0}{1}", vbCrLf, ex.Message)
        MessageBox.Show(Me, errorMsg, "ElvaRia Publisher", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Work goes through UiInvokeExtension.Dispatch, so button handlers and controller event
    ''' handlers share one way of changing the controls.
    ''' </summary>
    Private Sub UpdateControls(ByVal stage As ProcessStages)
        UiInvokeExtension.Dispatch(Sub()
                                       ' The flags are tested in order CanStop, Stopping, Running,
                                       ' and the first match wins. A stage carrying both the
                                       ' CanStop and Running bits therefore shows the enabled stop
                                       ' caption.
                                       If (stage And ProcessStages.CanStop) = ProcessStages.CanStop Then
                                           Me.btnBrowseDirPath.Enabled = False
                                           Me.btnRelocate.Enabled = True
                                           Me.btnRelocate.Text = ACTION_STOP_TEXT
                                       ElseIf (stage And ProcessStages.Stopping) = ProcessStages.Stopping Then
                                           Me.btnBrowseDirPath.Enabled = False
                                           Me.btnRelocate.Enabled = False
                                           Me.btnRelocate.Text = ACTION_STOPPING_TEXT
                                       ElseIf (stage And ProcessStages.Running) = ProcessStages.Running Then
                                           Me.btnBrowseDirPath.Enabled = False
                                           Me.btnRelocate.Enabled = False
                                           Me.btnRelocate.Text = ACTION_PERFORMING_TEXT
                                       Else
                                           Me.btnBrowseDirPath.Enabled = True
                                           Me.btnRelocate.Enabled = True
                                           Me.btnRelocate.Text = ACTION_DEFAULT_TEXT
                                       End If
                                   End Sub)
    End Sub

    ''' <summary>
    ''' If the text box still holds the current cache path, compared without case, the user is asked
    ''' for a folder first. Cancelling that dialog ends the method without changing state.
    ''' </summary>
    Private Sub StartRelocating()
        Dim newDirPath = Me.txtLocalCacheDirPath.Text
        Dim oldLocalCacheDirPath = LibraryInfo.LocalCacheDirPath

        If String.Compare(newDirPath, oldLocalCacheDirPath, True) = 0 Then
            newDirPath = Me.SelectNewLocalCacheDirPath()

            If String.IsNullOrEmpty(newDirPath) Then Return
        End If

        Try
            ' Verification runs again here because the text box may hold a path typed or left over
            ' from earlier rather than one from the dialog.
            Me.VerifyNewLocalCacheDirPath(newDirPath)

            ' Both buttons are disabled before the controller starts. They are enabled again only
            ' by the ProcedureStarted event, which sets the CanStop state, or by the catch block
            ' below.
            Me.UpdateControls(ProcessStages.Running)

            ' Normalises to exactly one trailing separator. D:\Cache becomes D:\Cache\, and
            ' D:\Cache\\ also becomes D:\Cache\.
            newDirPath = newDirPath.TrimEnd({Path.DirectorySeparatorChar}) & Path.DirectorySeparatorChar

            Me.GetService(Of LocalCacheRelocationController).StartRelocating(LibraryInfo.LocalCacheDirPath, newDirPath)
        Catch ex As Exception
            ' Any failure, in verification or in starting the controller, puts the buttons back to
            ' the idle state before the error is shown.
            Me.UpdateControls(ProcessStages.Idel)
            Me.ShowErrorMessage(ex)
        End Try
    End Sub

    Private Sub StopRelocating()
        ' The stop button is disabled and captioned as stopping until the controller raises
        ' ProcedureCompleted or ProcedureAborted.
        Me.UpdateControls(ProcessStages.Stopping)

        Me.GetService(Of LocalCacheRelocationController).StopRelocating()
    End Sub

    Private Sub localCacheRelocationCtrl_ProcedureStarted(ByVal sender As Object, ByVal e As LocalCacheRelocationEventArgs)
        Me.UpdateControls(ProcessStages.CanStop)
    End Sub

    ''' <summary>
    ''' The controller's reported destination, not the text box, becomes the stored cache path. The
    ''' text box is then refreshed from that same value.
    ''' </summary>
    Private Sub localCacheRelocationCtrl_ProcedureCompleted(ByVal sender As Object, ByVal e As LocalCacheRelocationEventArgs)
        Dim destinationDirPath = e.DestinationDirPath

        LibraryInfo.LocalCacheDirPath = destinationDirPath

        CvUiUtil.UpdateControlText(Me.txtLocalCacheDirPath, destinationDirPath)

        Me.UpdateControls(ProcessStages.Idel)
    End Sub

    ''' <summary>
    ''' An aborted run leaves LibraryInfo.LocalCacheDirPath unchanged and only resets the buttons.
    ''' </summary>
    Private Sub localCacheRelocationCtrl_ProcedureAborted(ByVal sender As Object, ByVal e As LocalCacheRelocationEventArgs)
        Me.UpdateControls(ProcessStages.Idel)
    End Sub
End Class
End Namespace

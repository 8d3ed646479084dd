Imports System.ComponentModel.Design
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports FenviNor

Namespace ElvaRia.Upload.Manager

    ''' <summary>Log category of the sync manager; its logger is shared with the host's main logger.</summary>
    Public Class ManagerLogger
        Inherits FenviNor.Log.LoggerBase
    End Class

    Public Class ManagerLog
        Inherits FenviNor.Log.LoggerManager(Of ManagerLogger)
    End Class

    Public NotInheritable Class SharedProperties
        ''' <summary>The knowledge base page shown when the upload queue stops (set by the host for its customer).</summary>
        Public Shared Property KnowledgeBaseUrl As String
    End Class

    ''' <summary>
    ''' The records of the library with their ElvaRia Online state; Synchronise sends the chosen
    ''' records to ElvaRia Online, a double click shows the record in the library tree. The host adds
    ''' its ILibraryTreeView to Services; the library data and sync managers are the tree view's services.
    ''' </summary>
    Public Class SyncManagerForm
        Inherits Form

        Private ReadOnly _services As New ServiceContainer()
        Private ReadOnly recordListView As New ListView With {.View = View.Details, .FullRowSelect = True, .Dock = DockStyle.Fill}
        Private ReadOnly statusLabel As New LinkLabel With {.Dock = DockStyle.Bottom, .Height = 22}
        Private ReadOnly buttonPanel As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
        Private ReadOnly closeButton As New Button With {.Text = "Close", .DialogResult = DialogResult.Cancel}
        Private ReadOnly syncButton As New Button With {.Text = "Synchronise", .Width = 100}
        Private ReadOnly refreshButton As New Button With {.Text = "Refresh"}

        Public Sub New()
            Text = "Sync Manager"
            ClientSize = New Size(600, 420)
            CancelButton = closeButton
            recordListView.Columns.Add("ID", 60)
            recordListView.Columns.Add("Title", 360)
            recordListView.Columns.Add("ElvaRia Online", 140)
            buttonPanel.Controls.AddRange(New Control() {closeButton, syncButton, refreshButton})
            Controls.Add(recordListView)
            Controls.Add(buttonPanel)
            Controls.Add(statusLabel)
            AddHandler Load, Sub() LoadRecords()
            AddHandler refreshButton.Click, Sub() LoadRecords()
            AddHandler syncButton.Click, AddressOf SyncButton_Click
            AddHandler closeButton.Click, Sub() Close()
            AddHandler recordListView.DoubleClick, AddressOf RecordListView_DoubleClick
            AddHandler statusLabel.LinkClicked, AddressOf StatusLabel_LinkClicked
        End Sub

        Public ReadOnly Property Services As IServiceContainer
            Get
                Return _services
            End Get
        End Property

        ''' <summary>The service of type T the host added; Nothing when there is none.</summary>
        Public Function GetServiceInType(Of T As Class)() As T
            Return TryCast(_services.GetService(GetType(T)), T)
        End Function

        Private ReadOnly Property HostServices As IServiceProvider
            Get
                Return TryCast(GetServiceInType(Of ILibraryTreeView)(), IServiceProvider)
            End Get
        End Property

        Private Function GetHostService(Of T As Class)() As T
            Return If(HostServices Is Nothing, Nothing, TryCast(HostServices.GetService(GetType(T)), T))
        End Function

        Private Sub LoadRecords()
            recordListView.Items.Clear()
            statusLabel.LinkArea = New LinkArea(0, 0)
            Dim dataSource = GetHostService(Of DirectLibraryDataSource)()
            Dim syncManager = GetHostService(Of RecordSyncManager)()
            If dataSource Is Nothing Then
                statusLabel.Text = "The library data is not available."
                Return
            End If
            For Each row In dataSource.RawData.CV_Videos.Where(Function(r) r.RowState <> DataRowState.Deleted)
                Dim synced As Boolean = syncManager IsNot Nothing AndAlso IsRecordSync(syncManager, dataSource, row.ID)
                recordListView.Items.Add(New ListViewItem(New String() {row.ID.ToString(), If(row.IsNull("VideoTitle"), String.Empty, row.VideoTitle), If(synced, "Synchronised", "Not synchronised")}) With {.Tag = row.ID})
            Next
            statusLabel.Text = String.Format("{0} records.", recordListView.Items.Count)
        End Sub

        ''' <summary>What the sync manager keeps: the record was sent and has not changed since (False for a record that can't be read).</summary>
        Private Shared Function IsRecordSync(ByVal syncManager As RecordSyncManager, ByVal dataSource As DirectLibraryDataSource, ByVal recordId As Integer) As Boolean
            Try
                Using package As New ClkPackage
                    package.ReadLibraryRecord(recordId, dataSource)
                    Return syncManager.IsRecordSync(recordId, package.MetaValue)
                End Using
            Catch ex As Exception
                ManagerLog.RecordMessage(ex, String.Format("Reading record {0} failed.", recordId), "{1743001F-3931-4F2A-B8FE-316EB1E4002D}")
                Return False
            End Try
        End Function

        Private Sub SyncButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim syncManager = GetHostService(Of RecordSyncManager)()
            Dim dataSource = GetHostService(Of DirectLibraryDataSource)()
            If syncManager Is Nothing OrElse dataSource Is Nothing OrElse recordListView.SelectedItems.Count = 0 Then Return
            Dim failed As Integer = 0
            For Each item As ListViewItem In recordListView.SelectedItems
                Try
                    Using package As New ClkPackage
                        package.ReadLibraryRecord(CInt(item.Tag), dataSource)
                        If syncManager.SyncRecord(package, True) = Guid.Empty Then failed += 1
                    End Using
                Catch ex As Exception
                    failed += 1
                    ManagerLog.RecordMessage(ex, String.Format("Synchronising record {0} failed.", item.Tag), "{4E8B2D61-9C7A-4F35-A1D0-6B3E8C2F5A97}")
                End Try
            Next
            LoadRecords()
            If failed > 0 Then
                statusLabel.Text = String.Format("{0} records could not be synchronised with ElvaRia Online. More information", failed)
                statusLabel.LinkArea = If(String.IsNullOrEmpty(SharedProperties.KnowledgeBaseUrl), New LinkArea(0, 0), New LinkArea(statusLabel.Text.Length - 16, 16))
            End If
        End Sub

        Private Sub StatusLabel_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
            Try
                Process.Start(SharedProperties.KnowledgeBaseUrl)
            Catch ex As Exception
                ManagerLog.RecordMessage(ex, Nothing, "{7A1C5E39-2B8D-4F06-9E4A-3D6F1B8C2E75}")
            End Try
        End Sub

        Private Sub RecordListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim treeView = GetServiceInType(Of ILibraryTreeView)()
            If treeView IsNot Nothing AndAlso recordListView.SelectedItems.Count > 0 Then treeView.SelectItemFromLibraryTree(CStr(recordListView.SelectedItems(0).Tag))
        End Sub
    End Class

End Namespace

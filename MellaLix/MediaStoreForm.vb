Imports System.Web
Imports System.Text.RegularExpressions
Imports ElvaRia.Upload.Components


''' <summary>
''' A user control hosting a browser that catches links containing "downloadproxy", downloads the
''' package to disk and imports it into a folder the user picks. It also registers itself as an
''' application message filter.
''' </summary>
Public Class MediaStoreForm
    Inherits System.Windows.Forms.UserControl
    Implements System.Windows.Forms.IMessageFilter, IServiceProvider

    ''' <summary>
    ''' Parent form used by the folder dialog and the tree refresh; SetParentForm must be called
    ''' before any download link is followed, since both uses dereference it.
    ''' </summary>
    Private baseForm As LibraryMain

#Region "IServiceProvider Members"

    ''' <summary>
    ''' Answers lookups from the container made by the public constructor, which passes unresolved
    ''' types up to parentProvider; returns Nothing when no container exists.
    ''' </summary>
    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        If services Is Nothing Then Return Nothing
        Return services.GetService(serviceType)
    End Function

    Private services As System.ComponentModel.Design.ServiceContainer

#End Region

    Private Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parentProvider As IServiceProvider)
        Me.New()

        services = _
            New System.ComponentModel.Design.ServiceContainer(parentProvider)
    End Sub

    ''' <summary>
    ''' Pins the browser to the top-left corner and sizes it to fill the control; the Resize handler
    ''' keeps it that way. The message filter added here is removed again on Disposed.
    ''' </summary>
    Private Sub MediaStoreForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AxWebBrowser1.Location = New System.Drawing.Point(0, 0)
        AxWebBrowser1.Size = New System.Drawing.Size(Width, Height)
        Application.AddMessageFilter(Me)
        SetStyle(ControlStyles.Opaque, True)
    End Sub

    Private Sub MediaStoreForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Application.RemoveMessageFilter(Me)
    End Sub

    Public Sub SetParentForm(ByVal parentForm As LibraryMain)
        baseForm = parentForm
    End Sub

    Private Sub AxWebBrowser1_DocumentComplete(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_DocumentCompleteEvent) Handles AxWebBrowser1.DocumentComplete

    End Sub

    Private Sub MediaStoreForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        AxWebBrowser1.Size = New System.Drawing.Size(Width, Height)
    End Sub


    ''' <summary>
    ''' Runs before every navigation. A URL containing "downloadproxy" anywhere (case-sensitive) is
    ''' handled here: parse the query, pick a folder, download, cancel the browser's own navigation,
    ''' then import.
    ''' </summary>
    Private Sub AxWebBrowser1_BeforeNavigate2(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_BeforeNavigate2Event) Handles AxWebBrowser1.BeforeNavigate2
        Try
            Trace.WriteLine(e.uRL)
            Dim r As New Regex("downloadproxy")

            If (r.IsMatch(e.uRL)) Then
                Trace.WriteLine("MediaStore download")
                ' Takes everything after the first '?'; with no '?', IndexOf gives -1, so the
                ' whole URL is parsed. Example: "...downloadproxy?t=My%20Clip&id=7" gives t =
                ' "My%20Clip", decoded to "My Clip".
                Dim myArgs As Hashtable = Me.FillFromString(e.uRL.Substring(e.uRL.IndexOf("?"c) + 1))

                Dim title As String = "Media Store Video"

                title = HttpUtility.UrlDecode(myArgs("t"))

                Dim folderID As Integer = 0

                Dim sf As New SelectFolder(baseForm)
                sf.Text = "ElvaRia Media Store"
                sf.descriptionLabel.Text = "Please select a target folder for the Media Store Video"
                ' Dismissing the folder dialog cancels navigation, so the browser never loads the
                ' download URL itself.
                If sf.ShowDialog() <> DialogResult.OK Then
                    e.cancel = True
                    Exit Sub
                End If
                folderID = sf.folderID

                Dim pkgDir As String = "C:\MediaStore"
                System.IO.Directory.CreateDirectory(pkgDir)
                ' Format "N" gives 32 hex digits without dashes, so each download gets its own
                ' .clk name in the fixed folder. CreateDirectory does nothing if the folder
                ' already exists.
                Dim pkgPath As String = System.IO.Path.Combine(pkgDir, Guid.NewGuid().ToString("N") & ".clk")
                Dim f As New VideoDownloadProgressBar(title, "1")
                f.DownloadVideo(e.uRL, pkgPath)
                f.Close()
                e.cancel = True

                ' A throwaway node carries the chosen folder ID in its Tag, which is how the
                ' importer learns the target folder.
                Dim tvn As New TreeNode
                tvn.Tag = folderID
                Dim cvpi As CVPackageImporterAsync
                cvpi = New CVPackageImporterAsync(Me)
                cvpi.FileName = pkgPath
                cvpi.SelectedNode = tvn
                ' An invalid package ends the handler with navigation already cancelled and the
                ' downloaded file left in place.
                If Not cvpi.ValidateElvaRiaPackage(pkgPath) Then
                    cvpi = Nothing
                    Exit Sub
                Else
                    cvpi.CopyElvaRiaFilesAsync()
                    e.cancel = True
                End If
                Try

                    ' Reloads the library from the data source service and passes it to the parent
                    ' form so the tree shows the import. Failures here go to a message box instead
                    ' of the outer handler.
                    Dim dlds As ElvaRia.Data.Local.DirectLibraryDataSource = Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)()
                    dlds.LoadAllLibraryContent()

                    baseForm.RefreshTreeView(dlds)

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "ElvaRia Media Store")
                End Try


            End If

            ' Runs on every navigation, not only downloads; any exception from here or above is
            ' written to the console and swallowed.
            AxWebBrowser1.Document.body().Scroll = "no"
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the default False for every message, so nothing is filtered out and each message is
    ''' still dispatched.
    ''' </summary>
    Protected Overridable Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
        Try
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
        End Try
    End Function

    Private Sub MediaStoreForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Trace.WriteLine("mouse down")
    End Sub

    Public Delegate Sub DVRRefreshTreeViewAtDelegate(ByVal categoryID As String)

    ''' <summary>
    ''' Splits a query string into a name-to-value Hashtable without decoding. A pair ends at
    ''' '&amp;', and the first '=' splits name from value, so "a=b=c" gives a -&gt; "b=c". A segment
    ''' with no '=' gets a Nothing key, which Hashtable.Add rejects, as it does a repeated name. A
    ''' trailing '&amp;' adds nothing, and Nothing or "" gives an empty table.
    ''' </summary>
    Public Function FillFromString(ByVal s As String) As Hashtable
        Dim d As Hashtable = New Hashtable()

        Dim len As Integer = If(s IsNot Nothing, s.Length, 0)

        Dim i As Integer = 0

        While i < len
            ' find next & while noting first = on the way (and if there are more)

            Dim eqIndex As Integer = -1

            ' si marks the start of the current segment; the inner loop leaves i on the '&' or at
            ' the end.
            Dim si As Integer = i

            While i < len

                Dim ch As [Char] = s(i)

                If ch = "="c Then
                    If eqIndex < 0 Then
                        eqIndex = i
                    End If
                ElseIf ch = "&"c Then
                    Exit While
                End If

                i += 1

            End While

            ' extract the name / value pair

            Dim name As String = Nothing

            Dim value As String = Nothing

            If eqIndex >= 0 Then
                name = s.Substring(si, eqIndex - si)

                ' The length leaves out the '=': for "id=7", si 0, eqIndex 1 and i 3 give
                ' Substring(2, 1) = "7".
                value = s.Substring(eqIndex + 1, i - eqIndex - 1)
            Else
                value = s.Substring(si, i - si)
            End If

            ' add name value

            d.Add(name, value)

            i += 1

        End While

        Return d
    End Function
End Class

Imports ElvaRia.PlayerComponent.Model
Imports ElvaRia.IO

Imports ElvaRia.Components.CommonFolder
Imports System.IO

''' <summary>
''' Supplies the chapters of a shared-folder package. Each entry copies and decrypts its file only
''' when PrepareFile is called.
''' </summary>
Public Class ShareFolderVideoDataProvider
    Implements ElvaRia.PlayerComponent.IDataSourceProvider
    Implements IDisposable

    Private disposedValue As Boolean
    Private _dataList As New List(Of DataEntry)
    Private _tag As Object
    Private hdlCtrlTmpFile As FenviNor.CvTempFileController

#Region " IDisposable Support "

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' Errors while disposing the temp controller are swallowed, so this Dispose does not
            ' throw from that step.
            Try
                If (hdlCtrlTmpFile IsNot Nothing) Then
                    hdlCtrlTmpFile.Dispose()
                End If
            Catch
            End Try
        End If
        Me.disposedValue = True
    End Sub

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "IDataSourceProvider"

    Public Property DataList As System.Collections.Generic.List(Of DataEntry) Implements ElvaRia.PlayerComponent.IDataSourceProvider.DataList
        Get
            Return _dataList
        End Get
        Set(value As System.Collections.Generic.List(Of DataEntry))
            _dataList = value
        End Set
    End Property

    Public Property Tag As Object Implements ElvaRia.PlayerComponent.IDataSourceProvider.Tag
        Get
            Return _tag
        End Get
        Set(value As Object)
            _tag = value
        End Set
    End Property

#End Region


    Public Sub New(ByVal clk As CLK)

        ' 設定 Temp Path 
        Dim tmpBasePath As String = String.Format("ElvaRia\ElvaRia Library\Working Folder\{0}", LongPath.GetFileNameWithoutExtension(clk.BaseUrl))
        Me.hdlCtrlTmpFile = New FenviNor.CvTempFileController(tmpBasePath)

        Dim clkDirPath As String = Path.GetDirectoryName(clk.BaseUrl)
        ' PlayVideo reuses this provider while its Tag is the CLK being played.
        Me._tag = clk

        For Each chapter As CLKChapter In clk.Chapters

            ' Chapter paths are resolved relative to the folder that holds the package file.
            Dim sourceFilePath As String = LongPath.Combine(clkDirPath, chapter.Path)
            ' The temp file keeps the source file name behind the chapter index, so two chapters
            ' with the same file name get separate temp paths.
            Dim tmpFilePath As String = LongPath.Combine(Me.hdlCtrlTmpFile.TempPath, String.Format("{0}_{1}", Me._dataList.Count, LongPath.GetFileName(sourceFilePath)))
            ' Registered for deletion before the file exists; PrepareFile creates it later.
            hdlCtrlTmpFile.AddToAutoDeleteList(tmpFilePath)

            Dim chapterDataEntry As New ShareFolderChapterDataEntry() With {.DataPath = tmpFilePath, .SourceFilePath = sourceFilePath, .Tag = chapter}

            Me._dataList.Add(chapterDataEntry)
        Next

    End Sub

End Class

' Supplies the player with one chapter entry per chapter of a library record, chosen by record ID.
' The constructor first creates the temp-file controller, then a service container chained to the
' caller's provider, and then loads the record. The record is read through a local library data
' source when the parent provider offers one, and from the library database files otherwise. Each
' chapter gets a temp path, which LibraryChapterDataEntry fills later in PrepareFile. Disposing
' releases both the temp-file controller and the loaded package.
Imports ElvaRia.PlayerComponent.Model
Imports FenviNor.Log

Friend Class LibraryVideoDataProvider
	Implements ElvaRia.PlayerComponent.IDataSourceProvider
	Implements IDisposable
	Implements System.IServiceProvider


	Private chapterList As New List(Of DataEntry)
	Private disposedValue As Boolean = False
	Private services As ComponentModel.Design.ServiceContainer


	Public Property DataList() As System.Collections.Generic.List(Of DataEntry) Implements ElvaRia.PlayerComponent.IDataSourceProvider.DataList
		Get
			Return chapterList
		End Get
		Set(ByVal value As System.Collections.Generic.List(Of DataEntry))
			chapterList = value
		End Set
	End Property
	Private hdlClkPkg As FenviNor.ClkPackage = Nothing

       Private hdlCtrlTmpFile As FenviNor.CvTempFileController

	Public Property Tag() As Object Implements ElvaRia.PlayerComponent.IDataSourceProvider.Tag
		Get
			Return hdlClkPkg
		End Get
		Set(ByVal value As Object)
			' Values that are not a ClkPackage are ignored silently, and the previous package is
			' kept.
			If value IsNot Nothing AndAlso GetType(FenviNor.ClkPackage).IsAssignableFrom(value.GetType()) Then
				hdlClkPkg = CType(value, FenviNor.ClkPackage)
			End If
		End Set
	End Property


	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' The flag makes repeated Dispose calls no-ops; both resources are released regardless of
		' the disposing argument.
		If (Not Me.disposedValue) Then

               If (hdlCtrlTmpFile IsNot Nothing) Then
                   hdlCtrlTmpFile.Dispose()
               End If

               If (hdlClkPkg IsNot Nothing) Then
                   hdlClkPkg.Dispose()
               End If

           End If
		Me.disposedValue = True
	End Sub

       'Implements IDisposable.Dispose
       Public Sub Dispose() Implements IDisposable.Dispose
           'Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
           Dispose(True)
           GC.SuppressFinalize(Me)
       End Sub

       Public Function GetService(ByVal serviceType As Type) As Object Implements System.IServiceProvider.GetService
		' The container is created only by the public constructor, so a provider built through the
		' protected constructor alone answers Nothing for every service.
		If services Is Nothing Then
			Return Nothing
		End If
		Return services.GetService(serviceType)
	End Function


	Public ReadOnly Property RecordInfo() As FenviNor.ClkPackage
		Get
			Return hdlClkPkg
		End Get
	End Property

	Protected Sub New()
		Me.hdlCtrlTmpFile = New FenviNor.CvTempFileController("ElvaRia\Files\") With { _
			 .DeleteTempDirectoryRecursively = False _
		}
	End Sub

	Public Sub New(ByVal intNewRecordId As Integer, ByVal parentProvider As IServiceProvider)
		Me.New()

		' This must come before SetDataSource, because the local-library lookup there resolves
		' through GetService on this instance.
		Me.services = New ComponentModel.Design.ServiceContainer(parentProvider)

		SetDataSource(intNewRecordId)

		' SetDataSource sets hdlClkPkg to Nothing when loading fails, and a record whose ID is not
		' positive is also treated as not found; the temp controller is released before throwing.
		If hdlClkPkg Is Nothing OrElse hdlClkPkg.ID <= 0 Then
			Me.Dispose()
			Throw New ArgumentException(String.Format("Cannot find record from ElvaRia. ID: {0}.", intNewRecordId))
		End If
	End Sub


	Protected Overridable Sub SetDataSource(ByVal intNewRecordId As Integer)

		Try

			hdlClkPkg	= New FenviNor.ClkPackage()

			Dim serviceOfLocalLibrary = ElvaRia.Upload.Components.ServiceProviderExtension.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)(Me)
			If serviceOfLocalLibrary Is Nothing Then
				hdlClkPkg.ReadLibraryRecord(False, intNewRecordId, LibraryMain.LibraryDatabasePath, LibraryMain.DataPath)
			Else
				hdlClkPkg.ReadLibraryRecord(intNewRecordId, serviceOfLocalLibrary)
			End If

			For Each chapter As FenviNor.ClkPackage.Chapter In hdlClkPkg.Chapters
				' Temp files are named by chapter ID with the chapter's own extension.
				Dim filePath As String = hdlCtrlTmpFile.GetTempFile(CStr(chapter.ID), chapter.Extension, True)
				chapterList.Add(New LibraryChapterDataEntry(chapter) With { _
					.DataPath = filePath _
				})
			Next

		Catch ex As Exception
               LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{6B5C8E65-9A74-4F82-B380-D270C1219EDA}")
               ' On any failure the list and package are reset together, so a partly loaded record
               ' is never exposed.
               chapterList.Clear()
               If hdlClkPkg IsNot Nothing Then
                   hdlClkPkg.Dispose()
                   hdlClkPkg = Nothing
               End If
           End Try

	End Sub

End Class

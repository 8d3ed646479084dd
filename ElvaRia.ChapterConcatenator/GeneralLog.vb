' GeneralLog fixes the logging category as "Publisher" in its shared constructor, which runs once
' before the class is first used. GeneralLogger tells its base class where to write: a
' "Logs\Chapter Concatenator" folder under the application's base directory, with a fixed file
' name prefix.
Imports System.IO
Imports FenviNor

Public Class GeneralLog
	Inherits FenviNor.Log.LoggerManager(Of GeneralLogger)

	Shared Sub New()
        CategoryName = "Publisher"
    End Sub

End Class

Public Class GeneralLogger
    Inherits FenviNor.Log.LoggerBase

    Public Sub New()
            Dim libraryType As String
            Dim libraryRunning As Boolean = False
            ' Using disposes the CvNetEx instance once the local-server query returns.
            Using cvNet = New FenviNor.CvNetEx()
                libraryRunning = cvNet.IsLocalLibraryServer()
            End Using

            libraryType = Nothing
            If libraryRunning Then
                libraryType = "Chapter Concatenator"
            Else
                libraryType = "Chapter Concatenator"
            End If

            ' For a base directory D, the combined path is D\Logs\Chapter Concatenator\.
            DirectoryPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, String.Format("{0}{1}\", "Logs\", libraryType))
            FilePrefix = "ChapterConcatenatorLog"
        End Sub
End Class

Imports System.IO
Imports FenviNor

''' <summary>
''' To encapsulate the retrieval of local server variables and definitions so we
''' dont pollute the class with repititive interactions with the CvNetEx environment
''' </summary>
''' <remarks></remarks>
Friend Class CvLibraryServerInfo

    Public Shared Property BinaryDataPath As String

    Public Shared Property DatabaseFilePath As String

    Public Shared Property RequestLogFilePath As String

    ''' <summary>
    ''' We only need to retrieve these server properties once per lifetime
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        Using netEx As New CvNetEx
            BinaryDataPath = netEx.GetLibraryServerDataPath
            DatabaseFilePath = netEx.GetLibraryServerDatabasePath
        End Using
        ' The log sits next to the database, so "D:\Lib\data\lib.db" gives
        ' "D:\Lib\data\RenvoVelRequests.txt".
        RequestLogFilePath = String.Format("{0}\RenvoVelRequests.txt", Path.GetDirectoryName(DatabaseFilePath))
    End Sub

End Class

Imports System.ComponentModel
Imports System.Reflection
Class LibraryInfoReader

    Private Shared netUtil As New FenviNor.CvNetEx

    Shared ReadOnly Property IsLibraryServer() As Boolean
        Get
            ' Any exception from the server check is reported as False, so a failed lookup is
            ' indistinguishable from "not the library server".
            Try
                Return netUtil.IsLocalLibraryServer()
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Shared ReadOnly Property DatabaseFilePath() As String
        Get
            ' Unlike IsLibraryServer, exceptions from this lookup are not caught and reach the
            ' caller.
            Return netUtil.GetLibraryServerDatabasePath()
        End Get
    End Property

    Shared ReadOnly Property BinaryDirPath() As String
        Get
            Return netUtil.GetLibraryServerDataPath()
        End Get
    End Property

    Public Shared Function GetProductName() As String
        Return "ElvaRia Publisher"
    End Function

    Public Shared Function GetCopyrightInfo() As String

        Dim thisAssem As Assembly = Assembly.GetEntryAssembly

        For Each element As Object In thisAssem.GetCustomAttributes(True)
            If TypeOf element Is AssemblyCopyrightAttribute Then
                Dim copyRightInfo As AssemblyCopyrightAttribute = _
                CType(element, AssemblyCopyrightAttribute)
                Return copyRightInfo.Copyright
            End If
        Next

        Return Nothing
    End Function

    Public Shared Function GetLibraryVersion() As Version
        Return New Version(Application.ProductVersion)
    End Function
End Class

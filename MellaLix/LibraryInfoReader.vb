Imports System.IO
Imports System.IO.Path
Imports System.Data.OleDb
Imports System.Reflection
Imports FenviNor
Imports ElvaRia.Components.PublishStructure

Friend Class LibraryInfoReader
    ''' <summary>
    ''' Participate in accessing NetEx
    ''' </summary>
    ''' <remarks>Used by LibraryMain.vb only</remarks>
    Private Shared netUtil As New CvNetEx

    ''' <summary>
    ''' Any exception raised by the check is treated as "not the library server".
    ''' </summary>
    Public Shared ReadOnly Property IsLibraryServer() As Boolean
        Get
            Dim isServer As Boolean
            Try
                isServer = netUtil.IsLocalLibraryServer
            Catch ex As Exception
                isServer = False
            End Try
            Return isServer
        End Get
    End Property

    ''' <summary>
    ''' Returns the file path to the library's ElvaRia database
    ''' </summary>
    Public Shared ReadOnly Property DatabaseFilePath() As String
        Get
            Return netUtil.GetLibraryServerDatabasePath
        End Get
    End Property

    Public Shared ReadOnly Property BinaryDirPath() As String
        Get
            Return netUtil.GetLibraryServerDataPath
        End Get
    End Property

    Public Shared Function GetProductName() As String
        Return "ElvaRia Publisher"
    End Function

    ''' <summary>
    ''' Assembly's copyright information
    ''' </summary>
    ''' <returns>String</returns>
    Public Shared Function GetCopyrightInfo() As String
        Dim customAttributes() As Object
        Dim attribute As Object

        customAttributes = Assembly.GetEntryAssembly.GetCustomAttributes(True)

        ' Returns the first AssemblyCopyrightAttribute found, or Nothing if the entry assembly has
        ' none.
        For Each attribute In customAttributes
            If TypeOf attribute Is AssemblyCopyrightAttribute Then
                Return CType(attribute, AssemblyCopyrightAttribute).Copyright
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function GetLibraryVersion() As Version
        ' Version parsing throws if ProductVersion is not in a numeric dotted form.
        Return New Version(Application.ProductVersion)
    End Function
End Class

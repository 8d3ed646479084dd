Imports FenviNor
''' <summary>
''' Separate folders and file prefixes keep master-server logs apart from plain publisher logs on
''' the same install.
''' </summary>
Public Class GeneralLogger
    Inherits Log.LoggerBase

    Public Sub New()
        ' Check whether this computer is running a ElvaRia Library server
        Dim bIsRunningRenvoVel As Boolean = False
        Using NetEx As New CvNetEx()
            bIsRunningRenvoVel = NetEx.IsLocalLibraryServer()
        End Using

        Dim DirectoryName As String = Nothing
        If (bIsRunningRenvoVel = True) Then
            DirectoryName = "Master ElvaRia Publisher"
        Else
            DirectoryName = "ElvaRia Publisher"
        End If

        ' Log into Logs\<DirectoryName>\ under run directory
        DirectoryPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _
                                                  String.Format("{0}{1}\", _
                                                      "Logs\", DirectoryName))
        ' For example, on a library server, logs go to "<base>\Logs\Master ElvaRia Publisher\"
        ' with the prefix "MasterPublisherLog".
        If (bIsRunningRenvoVel = True) Then
            FilePrefix = "MasterPublisherLog"
        Else
            FilePrefix = "PublisherLog"
        End If
    End Sub

End Class

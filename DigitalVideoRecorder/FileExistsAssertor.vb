' Checks that the path held in fileExists exists on disk and throws AssertFailedException
' otherwise, so it can act as a child of CompoundAssertor.
Imports System
Imports System.Collections
Imports System.IO

Public Class FileExistsAssertor
    Implements IAssertor

    Private _fileExists As String

    Public Property fileExists() As String
        Get
            Return Me._fileExists
        End Get
        Set
            If Not Object.Equals(Me._fileExists, Value) Then
                Me._fileExists = Value
            End If
        End Set
    End Property

    #Region "IAssertor Members"
    Public Sub Assert(context As Hashtable, services As IServiceProvider) Implements IAssertor.Assert
        Dim fileName As String = Me.fileExists
        ' The "context:" prefix is only stripped; the rest is used as the path itself and is not
        ' looked up in context. A Nothing path throws at StartsWith.
        If fileName.StartsWith("context:") Then
            fileName = fileName.Substring("context:".Length)
        End If
        ' This runs after stripping, so "context:" alone fails as a missing file name.
        If fileName = String.Empty Then
            Throw New AssertFailedException("Missing FileName.")
        End If
        If Not File.Exists(fileName) Then
            Throw New AssertFailedException("ElvaRia Digital Video Recorder was unable to locate the file:" + vbCrLf + fileName)
        End If
    End Sub
    #End Region
End Class

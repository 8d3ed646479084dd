Imports FenviNor
Imports System.Data.SqlClient

Namespace MellaLix.HomeSystem
''' <summary>
''' Holds a recording's ID and its home status bit flags. Both are 0 until loaded.
''' </summary>
Class MainController
    Implements IDisposable

#Region "Properties"

    Private disposedValue As Boolean        ' To detect redundant calls
    Private intRecordId As Integer
    Private intHomeStatus As Integer

    Public Property RecordId() As Integer
        Get
            Return intRecordId
        End Get
        Set(ByVal value As Integer)
            intRecordId = value
        End Set
    End Property

    Public Property HomeStatus() As Integer
        Get
            Return intHomeStatus
        End Get
        Set(ByVal value As Integer)
            intHomeStatus = value
        End Set
    End Property

#End Region

#Region "Constructor And Destructor"

    Public Sub New()
        ' Initialized
        disposedValue = False
        intRecordId = 0
        intHomeStatus = 0
    End Sub

    Public Sub New(ByVal record As ICvdbRecord)
        Me.New()

        ' A Nothing record leaves both values at 0.
        LoadDataRowData(record)
    End Sub

#End Region

#Region "Load Data Row"

    Private Sub LoadDataRowData(ByVal record As ICvdbRecord)
        Try
            If record Is Nothing Then
                Exit Sub
            End If

            ' Load record data
            intRecordId = record.ID
            intHomeStatus = record.HomeStatus
        Catch exReThrow As Threading.ThreadAbortException
            ' Mark as rethrow exception
            Throw exReThrow
        Catch ex As Exception
            ' If reading the status fails after the ID was read, the ID stays set while the status
            ' stays 0.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{8EE83BCD-CDD4-443A-83FE-DDFB4C341A9C}")
        End Try
    End Sub

#End Region

#Region "Dispose object"

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' There is nothing to release. Dispose only marks the object as disposed.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


    ' Home link submodule

    Public Shared Function IsReencodeToWmvEnabled() As Boolean
        ' Load registry information
        Try
        Using regVideoLinks As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.LocalMachine.CreateSubKey( _
                "SOFTWARE\ElvaRia\ElvaRia Library")
            ' CreateSubKey creates the key if it is missing and needs write access to HKLM, so
            ' this can throw without that right; the function then returns False.
            If (regVideoLinks Is Nothing = False) Then
                ' Registry entry exist
                Dim nWmvReencodeEnabled As Integer = 0
                Dim objWmvReencodeEnabled As Object = regVideoLinks.GetValue("AllowWmvReencode")
                ' A missing value is written as 0 and reads as disabled. A non-integer value also
                ' gives False. Any positive integer enables it: "1" gives True, while "0" and "-1"
                ' give False.
                If (objWmvReencodeEnabled Is Nothing) Then
                    ' If there is no such registry value, create it
                    regVideoLinks.SetValue("AllowWmvReencode", 0)
                ElseIf (Integer.TryParse(objWmvReencodeEnabled.ToString(), nWmvReencodeEnabled)) Then
                    ' Is nWmvReencodeEnabled > 0?
                    Return (nWmvReencodeEnabled > 0)
                End If
            End If
        End Using
        Catch ex As UnauthorizedAccessException
            ' No write access to the registry key: treat as disabled.
        Catch ex As System.Security.SecurityException
            ' No permission to access the registry key: treat as disabled.
        End Try

        Return False
    End Function

    Public Function LinkAvailable(ByVal intCacheType As CacheType) As Boolean
        ' Every bit of the cache type must be set. For example, with status 6, type 2 gives True,
        ' but type 3 gives False because bit 1 is clear.
        If (intHomeStatus And CInt(intCacheType)) = CInt(intCacheType) Then
            Return True
        End If

        Return False
    End Function

    Public Function FlaggedToSync() As Boolean
        ' Bit 0 marks the record for sync. For example, status 5 gives True and status 4 gives
        ' False.
        If (intHomeStatus And 1) > 0 Then
            Return True
        End If

        Return False
    End Function

End Class
End Namespace

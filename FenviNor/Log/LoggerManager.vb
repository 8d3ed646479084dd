Imports System.Threading

Namespace Log

    ''' <summary>
    ''' One shared logger per logger type T. CategoryName heads every entry; Logger may be pointed
    ''' at another manager's logger so several components write into one file.
    ''' </summary>
    Public Class LoggerManager(Of T As {LoggerBase, New})

        Private Shared hdlLogger As LoggerBase
        Private Shared strCategoryName As String = GetType(T).Name
        Private Shared ReadOnly hdlLock As New Object()

        Public Shared Property CategoryName() As String
            Get
                Return strCategoryName
            End Get
            Set(ByVal value As String)
                strCategoryName = value
            End Set
        End Property

        ''' <summary>
        ''' The logger in use; created on first read.
        ''' </summary>
        Public Shared Property Logger() As LoggerBase
            Get
                InitializeLogger()
                Return hdlLogger
            End Get
            Set(ByVal value As LoggerBase)
                hdlLogger = value
            End Set
        End Property

        Public Shared Sub InitializeLogger()
            SyncLock hdlLock
                If hdlLogger Is Nothing Then
                    hdlLogger = New T()
                End If
            End SyncLock
        End Sub

        Public Shared Sub CloseLogger()
            SyncLock hdlLock
                If hdlLogger IsNot Nothing Then
                    hdlLogger.CloseLog()
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Records a message; failures are swallowed so logging never throws into the caller.
        ''' </summary>
        Public Shared Sub RecordMessage(ByVal lpEx As Exception, Optional ByVal lpStrMsg As String = Nothing, Optional ByVal lpStrTraceCode As String = Nothing)
            Try
                Logger.RecordLogMessage(strCategoryName, lpEx, lpStrMsg, lpStrTraceCode)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
            End Try
        End Sub

    End Class

End Namespace

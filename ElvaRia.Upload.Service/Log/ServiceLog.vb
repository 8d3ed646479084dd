Imports FenviNor.Log

Namespace Log
    ''' <summary>
    ''' This is a helper component, to keep the log of this project
    ''' </summary>
    ''' <remarks>This class is designed to be fault-tolerance default</remarks>
    Friend Class ServiceLog
        Inherits LoggerManager(Of ServiceLogger)


        ''' <summary>
        ''' Each value is a separate bit, so levels can be combined with Or.
        ''' </summary>
        Public Enum MessageDetailLevel As Integer
            BasicMessage = 1
            DetailMessage = 2
            ErrorMessage = 4
            ErrorTrace = 8
        End Enum


        ''' <summary>
        ''' The main service log uses the category "Main".
        ''' </summary>
        Shared Sub New()
            LoggerManager(Of ServiceLogger).CategoryName = "Main"
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Shadows hides the base RecordMessage for calls made through ServiceLog. The message is
        ''' written to the main log first, then only its text, without the exception, is broadcast.
        ''' The level some callers pass is not used.
        ''' </summary>
        Public Shared Shadows Sub RecordMessage(Optional ByVal lpEx As Exception = Nothing, Optional ByVal Message As String = Nothing, Optional ByVal [GUID] As String = Nothing, Optional ByVal intReqMsgLvl As Integer = 0)
            LoggerManager(Of ServiceLogger).RecordMessage(lpEx, Message, [GUID])

            Call ServiceIPC.ServiceStateBroadcaster.SendMessage(Message)
        End Sub

    End Class
End Namespace

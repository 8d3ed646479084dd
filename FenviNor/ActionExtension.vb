Imports System.Runtime.CompilerServices
Imports System.Threading
Imports FenviNor.Log

''' <summary>
''' TryToDo runs one step of a longer job: a failure is logged and does not reach the caller,
''' so the next step still runs.
''' </summary>
Public Module ActionExtension

    ''' <summary>
    ''' The program's main window, given before it is shown.
    ''' </summary>
    Public Property BaseForm As System.Windows.Forms.Form

    <Extension()>
    Public Sub TryToDo(ByVal action As Action)
        Try
            action()
        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while running a step; the job goes on with the next one.", "{6F1F0B52-3C4D-4E0E-9A55-2B8E6A3D7C41}")
        End Try
    End Sub

End Module

' Logger manager that adds an optional debug log, which is switched on or off once from a registry
' value and appended to a text file.
Imports Microsoft.Win32
Imports FenviNor.Log
Imports System.IO
Imports System.Windows.Forms

Public Class AmLog
    Inherits LoggerManager(Of AccessManagerLogger)

    ''' <summary>
    ''' Runs before the first use of any shared member, so the inherited CategoryName is in place
    ''' before logging starts.
    ''' </summary>
    Shared Sub New()
        CategoryName = "Access Manager"
    End Sub

    ''' <summary>
    ''' Empty means not yet checked; the first DetailedLog call sets "ON" or "OFF", and the registry
    ''' is not read again.
    ''' </summary>
    Public Shared DetailedLogging As String = ""

    Public Shared Sub DetailedLog(ByVal msg As String)

        If (DetailedLogging = "OFF") Then
            Return
        End If

        Try
            If String.IsNullOrEmpty(DetailedLogging) Then
                Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ClickView\ClickView Library")
                    If key Is Nothing Then DetailedLogging = "OFF" : Exit Try
                    If key.GetValue("DetailedRequestLog") = "1" Then
                        DetailedLogging = "ON"
                    Else
                        DetailedLogging = "OFF"
                    End If
                End Using
            End If

            If DetailedLogging = "ON" Then
                Using sw As StreamWriter = File.AppendText(AppDomain.CurrentDomain.BaseDirectory + "\Logs\CalnoRexDebugLog.txt")
                    sw.WriteLine("{0}", msg)
                End Using
            End If
        Catch ex As Exception
            ' Any failure, whether in the registry read or the file write, turns detailed logging
            ' off for the rest of the run.
            DetailedLogging = "OFF"
        End Try
    End Sub

End Class

Imports System.Net.Sockets

''' <summary>
''' Asks a server through SyncSocket whether a newer release exists, then either launches the
''' external updater or tells the user the outcome.
''' </summary>
Public Class Update
    Public Function start()
        Try
            ' The request reads "UpdateLibrary|" plus that version, e.g. "UpdateLibrary|2.4.1". If
            ' the version lookup failed, nothing follows the bar.
            Dim request As String = "UpdateLibrary" & "|" & getCurrentVersionNumber() 'build update request

            Dim result As RenvoVel.ServicePublisher.AuthenticationResult

            Dim socket As New SyncSocket
            result = socket.StartConnectionUpdate(request)

            ' A result matching none of these branches shows no message.
            If result = RenvoVel.ServicePublisher.AuthenticationResult.AuthenticationProceedingToUpdate Then
                ' Process.Start does not wait, so this method returns while the updater is still
                ' running.
                System.Diagnostics.Process.Start(Application.StartupPath & "\ElvaRiaUpdate.exe", "RenvoVel")
            ElseIf result = RenvoVel.ServicePublisher.AuthenticationResult.AuthenticationUpdateUpToDate Then
                ' This reads the file version a second time, so if that lookup fails here the
                ' message shows empty parentheses.
                MsgBox("The current version of ElvaRia Publisher (" & getCurrentVersionNumber() & ") is the most recent update available from ElvaRia.", MsgBoxStyle.Information, "ElvaRia Publisher")
            ElseIf result = RenvoVel.ServicePublisher.AuthenticationResult.AuthenticationDownloadFailed Then
                MsgBox("The ElvaRia update download failed. Please try again.", MsgBoxStyle.Information, "ElvaRia Publisher")
            ElseIf result = RenvoVel.ServicePublisher.AuthenticationResult.AuthenticationServerNotFound Then
                MsgBox("ElvaRia could not be located. It may be currently offline.", MsgBoxStyle.Information, "ElvaRia Publisher")
            ElseIf result = RenvoVel.ServicePublisher.AuthenticationResult.AuthenticationNotAuthorisedToDownload Then
                MsgBox("Your user account does not have the required permissions to update ElvaRia. Please contact your system administrator.", MsgBoxStyle.Information, "ElvaRia Publisher")
            End If

        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Reads the file version of RenvoVel.exe in the startup folder and keeps only its first three
    ''' dot-separated parts.
    ''' </summary>
    Private Function getCurrentVersionNumber() As String

        Try
            Dim checkfile As FileVersionInfo
            checkfile = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.StartupPath & "\RenvoVel.exe")
            Return checkfile.FileVersion.Split(".")(0) & "." & checkfile.FileVersion.Split(".")(1) & "." & checkfile.FileVersion.Split(".")(2)
        Catch ex As Exception
            ' Nothing is returned when the file is missing, has no FileVersion, or has fewer than
            ' three parts.
            Return Nothing
        End Try

    End Function

End Class

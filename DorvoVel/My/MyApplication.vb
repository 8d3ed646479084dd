Imports Microsoft.VisualBasic.ApplicationServices

Namespace My
    
    Partial Friend Class MyApplication

        ''' <summary>
        ''' Handle all the unhandled exception bubble up to the main form in here
        ''' </summary>
        ''' <param name="sender">The sender of this event</param>
        ''' <param name="e">The event argument of this event.</param>
        ''' <returns>If it returns true, then the application will exit, if it returns false,
        ''' then it will continue running the application.</returns>
        ''' <remarks>There is no default action for this event.</remarks>
        Protected Function OnUnhandledExceptionOccurred(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) As Boolean Handles Me.UnhandledException
            Try
                ' The full exception text goes into the dialog so users can report it.
                MessageBox.Show(My.Application.Info.Title & " encountered an error, and needs to shut down." & vbCrLf & vbCrLf &
                                     "Please save your work and restart the program." & vbCrLf & vbCrLf &
                                     "We apologise if it causes any inconvenience." & vbCrLf & vbCrLf &
                                     "Error Details: " & vbNewLine & e.Exception.ToString(), My.Application.Info.Title,
                                     MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Only once MainForm is set does this handler clear e.ExitApplication; during
                ' start-up the flag is left as the framework passed it in, so start-up errors end
                ' the program.
                If My.Application.MainForm Is Nothing Then
                    'The application is still starting up, essentially it is better to exit now.
                Else
                    'At this stage the application is running, and may performed some 
                    'pretty important task, lets set the e.ExitApplication to false,
                    'so that this application will continue to run.
                    e.ExitApplication = False
                End If

                ' Returns the same flag that was set on e, so the two always agree.
                Return e.ExitApplication
            Catch x As System.Threading.ThreadAbortException
                'Don't handle thread abort exception.
                Throw x
            Catch ex As Exception
                ' The GUID tags this call site in the log, separate from the network handler's.
                CvLog.RecordMessage(ex, "Error occurred while application is starting up.", "{6C824003-EE23-4fd5-BF98-8828313059CB}")
                ' Reaching here means the error dialog itself failed, so this reports exit without
                ' changing e.ExitApplication.
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Handle any network availability change in here
        ''' </summary>
        ''' <param name="sender">The sender of this event</param>
        ''' <param name="e">The event argument of this event.</param>
        ''' <remarks>There is no default action for this event.</remarks>
        Protected Function OnNetworkAvailabilityChangedOccurred(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.Devices.NetworkAvailableEventArgs) As Boolean Handles Me.NetworkAvailabilityChanged
            Try

                ' Only the change to unavailable gets a message; regaining the network is silent.
                If e.IsNetworkAvailable = True Then
                Else
                    MessageBox.Show(My.Application.Info.Title &
                                    " detected that the network is currently not available." & vbCrLf & vbCrLf &
                                    "You may want to save your current work to your local machine.", My.Application.Info.Title,
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Catch x As System.Threading.ThreadAbortException
                'Don't handle thread abort exception.
                Throw x
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while handling network availability changed event.", "{8D0E176F-937B-411a-A9F3-02B66C0D928E}")
                ' If the warning could not be shown, the current availability is returned instead.
                Return e.IsNetworkAvailable
            End Try
        End Function
    End Class

End Namespace

''' <summary>
''' Starts the application as a single instance: creating the named mutex reports whether it already
''' existed, and a second copy shows a message and exits. The first copy initializes culture, visual
''' styles and logging; the Exchange logger is also assigned to the component logger type, and setup
''' or shutdown errors go to the Windows event log. It stops if ExchangeServiceProvider.Instance is
''' Nothing, otherwise runs MainForm only after a sign-in dialog returns OK. Loggers close
''' afterwards, and GC.KeepAlive keeps the mutex referenced until Main ends so it is not collected
''' early.
''' </summary>
Public Class Program
    <STAThread()>
    Public Shared Sub Main()
        Dim noDuplication As Boolean = False
        Dim mutex As New Threading.Mutex(True, "{19C1EF3C-9B8F-4B5A-B628-42E1BC0BBDA6}", noDuplication)

		If Not noDuplication Then
			MessageBox.Show("The application is already running.", "ElvaRia Exchange", MessageBoxButtons.OK, MessageBoxIcon.Information)
			Application.Exit()
			Return
		End If

		ElvaRia.Resources.InitializeCultureInfo(False)

		Control.CheckForIllegalCrossThreadCalls = False
        Application.EnableVisualStyles()

		InitializeLogManagers()

		If ExchangeServiceProvider.Instance Is Nothing Then
			MessageBox.Show("Failed to start Exchange client instance.", "ElvaRia Exchange", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Application.Exit()
			Return
		End If

		Dim loginForm As OnlineLoginForm = New OnlineLoginForm()

        ' Main window runs only after a successful sign-in; when the browser sign-in is closed
        ' without one, the user name and password sign-in is offered instead.
        If loginForm.ShowDialog() = DialogResult.OK OrElse New LoginForm().ShowDialog() = DialogResult.OK Then
            Application.Run(New MainForm())
        End If
        CloseLogManagers()
        GC.KeepAlive(mutex)
    End Sub

    Private Shared Sub InitializeLogManagers()
        Try
            Dim appLog As ExchangeLog = New ExchangeLog
            Dim componentLog As ElvaRia.Exchange.Client.Component.CvLog = New ElvaRia.Exchange.Client.Component.CvLog
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).InitializeLogger()
            FenviNor.Log.LoggerManager(Of ElvaRia.Exchange.Client.Component.CvLogger).Logger = FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).Logger
        Catch ex As Exception
            EventLog.WriteEntry("ElvaRiaExchane", ex.Message)
        End Try
    End Sub

    Private Shared Sub CloseLogManagers()
        Try
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).CloseLogger()
        Catch ex As Exception
            EventLog.WriteEntry("ElvaRiaExchane", ex.Message)
        End Try
    End Sub
End Class

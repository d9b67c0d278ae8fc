' Sets up the Windows Forms application framework for BEopt: it picks the main form, lets several
' instances run, saves settings on exit, and ends when the main form closes. While the message
' loop runs, ErrorDisplayForm.MessageLoopRuns is true. Both normal shutdown and an unhandled
' exception release the database library lock if one is held. An unhandled exception is also
' logged as fatal and shown to the user.
Imports NLog
Imports MELTEBEX.BEopt.BEoptCommon
Imports System.Collections.ObjectModel

Namespace My
    Partial Friend Class MyApplication
        Private ReadOnly _logger As Logger
        Public Sub New()
            MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            _logger = LogManager.GetCurrentClassLogger
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutDownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.BEopt_MainForm
        End Sub
        Protected Overrides Sub OnRun()
            ' The flag is true only for the span of MyBase.OnRun, which runs the message loop
            ' until the main form closes.
            ErrorDisplayForm.MessageLoopRuns = True
            MyBase.OnRun()
            ErrorDisplayForm.MessageLoopRuns = False
        End Sub
        Protected Overrides Function OnInitialize(ByVal commandLineArgs As ReadOnlyCollection(Of String)) As Boolean
            ' Zero removes any minimum splash screen wait before the base initialisation runs.
            Me.MinimumSplashScreenDisplayTime = 0
            Return MyBase.OnInitialize(commandLineArgs)
        End Function
        Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            If DBManagement.IsUsingLibrary Then
                DBManagement.UnlockLibrary()
            End If
        End Sub
        Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ApplicationInfo.FatalErrorOccurred = True
            If DBManagement.IsUsingLibrary Then
                DBManagement.UnlockLibrary()
            End If
            ' Falls back to "Undefined Error" when the event, its exception or the message is null
            ' or empty; otherwise adds the stack trace and any inner exception message.
            Dim msg As String = "Fatal Application Error:" & Environment.NewLine & Environment.NewLine & _
                If(e Is Nothing OrElse e.Exception Is Nothing OrElse String.IsNullOrEmpty(e.Exception.Message), "Undefined Error", e.Exception.Message & Environment.NewLine & e.Exception.StackTrace & Environment.NewLine & If(e.Exception.InnerException Is Nothing, "", e.Exception.InnerException.Message)).ToString & _
                       Environment.NewLine & Environment.NewLine & "BEopt will now close."
            Dim evt As New LogEventInfo(LogLevel.Fatal, "ApplicationEventsLogger", msg)
            _logger.Log(evt)
            ' The original exception becomes the inner exception of the one that is shown.
            ErrorDisplayForm.ShowError(New Exception(msg, e.Exception))
        End Sub
    End Class
End Namespace

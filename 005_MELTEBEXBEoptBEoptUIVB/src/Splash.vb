' Shows the startup splash form and, unless suppressed, lets the user pick the application type
' (new construction or retrofit) and opt out of future prompts. ShowSplashScreen stores the
' project path and force flag before showing the form, and Splash_Load reads them to decide
' whether to hide the choice controls and show a loading label. Each choice is written to
' application settings and saved as soon as its control changes. SplashScreenClosed is raised by
' CloseForm, or by Continue once SetMainFormVisible has been called, and its argument is true when
' a project path was given.
Imports MELTEBEX.BEopt.BEoptCommon
Imports System.IO
Imports System.Threading
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports MELTEBEX.BEopt.ObjLibCS

Public Class Splash

    Private Const CP_NOCLOSE_BUTTON As Integer = &H200

    Public Event SplashScreenClosed(ByVal isLoadingProjectFile As Boolean)

    Private _thread As Threading.Thread
    ''' <summary>
    ''' Set only through SetMainFormVisible; until then, pressing Continue records the choice and
    ''' greys the controls but leaves the form open, so closing is left to CloseForm.
    ''' </summary>
    Private _mainFormVisible As Boolean = False
    Private _LoadingProject As String
    Private _forceDoNotShowChoices As Boolean
    Private ReadOnly _tooltip As New ToolTip
    ''' <summary>
    ''' Becomes true once the choice counts as made, either because the choices were hidden at load
    ''' or because Continue was pressed.
    ''' </summary>
    Public UserChoiceSet As Boolean = False

    Private Delegate Sub CommonDelegate()

    ''' <summary>
    ''' Shows the splash without blocking, so the caller can keep loading; the main form is
    ''' disabled until the user has chosen. Controls are re-enabled in case an earlier OK press
    ''' disabled them.
    ''' </summary>
    Public Sub ShowSplashScreen(Optional ByVal loadingProject As String = "", Optional ByVal ForceDoNotShowChoices As Boolean = False)
        Try
            _LoadingProject = loadingProject
            _forceDoNotShowChoices = ForceDoNotShowChoices
            SetUserChoiceControlsEnabled(True)
            ' Shown on the calling thread: Mono's X11 driver hangs when a second thread runs its own
            ' message loop (a scroll on one thread waits for an event the other one takes).
            Me.Show()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub CloseForm()
        ' Waits for the splash thread to create the handle, then marshals Close to that thread.
        Do While Not Me.IsHandleCreated AndAlso _thread IsNot Nothing AndAlso _thread.IsAlive
            Thread.Sleep(10)
        Loop
        ' Invoke runs Close on the thread that owns the form's handle, so the call works from any
        ' thread.
        Me.Invoke(New CommonDelegate(AddressOf Me.Close))
        _thread = Nothing
        ' Raised after the form is closed, so handlers never see an open splash.
        RaiseSplashScreenClosedEvent()
    End Sub

    Public Sub ActivateForm()
        Me.Invoke(New CommonDelegate(AddressOf Me.Activate))
    End Sub

    Public Sub SetMainFormVisible()
        _mainFormVisible = True
    End Sub

    Private Sub SetUserChoiceControlsEnabled(ByVal SetEnabled As Boolean)
        Me.btnContinue.Enabled = SetEnabled
        Me.btnChangelog.Enabled = SetEnabled
        Me.rbAppTypeNC.Enabled = SetEnabled
        Me.rbAppTypeRetrofit.Enabled = SetEnabled
        Me.chkDoNotAskAgain.Enabled = SetEnabled
        ' Label2 is greyed to match the disabled controls and goes back to black when they are
        ' enabled.
        If Not SetEnabled Then
            Me.Label2.ForeColor = SystemColors.ControlDarkDark
        Else
            Me.Label2.ForeColor = Color.Black
        End If
    End Sub

    Private Sub Splash_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Checking a radio button here fires its CheckedChanged handler, which logs and saves
            ' the value again; a setting matching neither type leaves both buttons unchecked.
            If Properties.Settings.Default.ApplicationType = BEoptCase.ApplicationTypeEnum.NewConstruction Then
                rbAppTypeNC.Checked = True
            ElseIf Properties.Settings.Default.ApplicationType = BEoptCase.ApplicationTypeEnum.Retrofit Then
                rbAppTypeRetrofit.Checked = True
            End If
            ' The choices are hidden when the user opted out earlier, when a project is being
            ' loaded, or when the caller forces it, and the choice is then treated as already
            ' made.
            If Properties.Settings.Default.DoNotAskAgainSplash OrElse Not String.IsNullOrEmpty(_LoadingProject) OrElse _forceDoNotShowChoices Then
                pnlUserChoices2.Visible = False
                chkDoNotAskAgain.Visible = False
                btnContinue.Visible = False
                btnChangelog.Visible = False
                ' Shrinks the form to the picture, an equal margin above and below, and two
                ' caption heights; for example, a top of 10, a height of 200 and a caption of 23
                ' give 20 + 200 + 46 = 266.
                Me.Height = PictureBox1.Top * 2 + PictureBox1.Height + SystemInformation.CaptionHeight * 2
                UserChoiceSet = True
            End If
            If Not String.IsNullOrEmpty(_LoadingProject) Then
                ' Only the file name is shown, so a path ending in House.xml gives "Loading
                ' House.xml...".
                lblLoading.Text = "Loading " & Path.GetFileName(_LoadingProject) & "..."
            Else
                lblLoading.Visible = False
            End If
            Me.Text = ApplicationInfo.TitlebarName(String.Empty, False, False, String.Empty, True, False)
            _tooltip.SetToolTip(Me.chkDoNotAskAgain, CommonMethods.SetToolTipTextWidth("If checked, you will no longer be prompted to choose a project type. This action can be undone from the Tools > Settings dialog.", 100))
            _tooltip.SetToolTip(Me.rbAppTypeNC, CommonMethods.SetToolTipTextWidth("New construction analysis.", 100))
            _tooltip.SetToolTip(Me.rbAppTypeRetrofit, CommonMethods.SetToolTipTextWidth("Retrofit (existing building) analysis.", 100))
            rbAppTypeNC.Text = BEoptProject.AppTypeName(BEoptCase.ApplicationTypeEnum.NewConstruction)
            rbAppTypeRetrofit.Text = BEoptProject.AppTypeName(BEoptCase.ApplicationTypeEnum.Retrofit)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RaiseSplashScreenClosedEvent()
        RaiseEvent SplashScreenClosed(Not String.IsNullOrEmpty(_LoadingProject))
    End Sub

    Private Sub BtnChangelog_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnChangelog.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The changelog file name comes from settings and is resolved against the startup
            ' folder before being opened by the shell.
            Dim ReadmePath = Path.Combine(ApplicationInfo.StartupPath, Properties.Settings.Default.Changelog)
            CommonMethods.OpenWithShell(ReadmePath)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnContinue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnContinue.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            UserChoiceSet = True
            ' Refresh repaints at once, so the greyed controls appear while the form may stay open
            ' waiting for the main form.
            SetUserChoiceControlsEnabled(False)
            Me.Refresh()
            ' Without a visible main form, the splash stays open and only CloseForm will close it
            ' and raise the event.
            If _mainFormVisible Then
                Me.Invoke(New CommonDelegate(AddressOf RaiseSplashScreenClosedEvent))
                Me.Close()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ChkDoNotAskAgain_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDoNotAskAgain.CheckedChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Saved on every toggle, so the opt-out lasts even if the splash is closed another
            ' way.
            Properties.Settings.Default.DoNotAskAgainSplash = chkDoNotAskAgain.Checked
            Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RbAppTypeNC_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbAppTypeNC.CheckedChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Runs on any change of this button's state, not only when it becomes checked.
            Properties.Settings.Default.ApplicationType = BEoptCase.ApplicationTypeEnum.NewConstruction
            Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RbAppTypeRetrofit_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbAppTypeRetrofit.CheckedChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Properties.Settings.Default.ApplicationType = BEoptCase.ApplicationTypeEnum.Retrofit
            Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Sub New(ByVal parentFont As Font)
        ' The font is assigned before InitializeComponent, so the designer-built controls are
        ' created under the parent's font.
        Me.Font = parentFont
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
End Class

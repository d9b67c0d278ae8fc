' Shows the application's version details and opens the changelog. On load, the version label is
' filled and the placeholder markers in the rich text box are replaced. OK sets the dialog result
' and closes the form, and the changelog button opens a file found next to the startup path. Each
' handler logs the sender first and sends any exception to the shared error form, so nothing
' propagates to the caller.
Imports System.Windows.Forms
Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class AboutDialog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Call ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub AboutDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.lblVersion.Text = "Version: " & Application.ProductVersion
            ' VERSIONFLAG and APPFLAG are literal markers in the box's designer text. If a marker
            ' is absent, Replace leaves the text unchanged.
            Me.RichTextBox4.Text = Me.RichTextBox4.Text.Replace("VERSIONFLAG", Application.ProductVersion)
            Me.RichTextBox4.Text = Me.RichTextBox4.Text.Replace("APPFLAG", Application.ProductName)

            Me.Activate()
        Catch ex As Exception
            Call ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub New(ByVal parentFont As System.Drawing.Font)

        ' Font is assigned before InitializeComponent, so the designer code runs with the caller's
        ' font already set on the form.
        Me.Font = parentFont
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub Changelog_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Changelog_button.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The file name comes from the shared settings and is resolved against the startup
            ' directory, so the result is a full path.
            Dim changelogPath As String = System.IO.Path.Combine(ApplicationInfo.StartupPath(), MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.Changelog)
            CommonMethods.OpenWithShell(changelogPath)
        Catch ex As Exception
            Call ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

End Class

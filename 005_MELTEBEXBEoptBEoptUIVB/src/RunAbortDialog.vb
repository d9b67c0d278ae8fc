''' <summary>
''' Shows a warning dialog with the given caption, message and exclamation icon, plus an optional
''' checkbox with a tooltip; OK and Cancel set the form's DialogResult.
''' </summary>
Public Class RunAbortDialog

    Public Sub New(ByVal caption As String, ByVal msg As String, ByVal ShowClearOutputCheckbox As Boolean, ByVal parentFont As System.Drawing.Font)

        ' Set before InitializeComponent so the controls it creates inherit the caller's font.
        Me.Font = parentFont

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        PictureBox1.Image = SystemIcons.Exclamation.ToBitmap

        Me.Text = caption
        txtInstructions.Text = msg

        chkPurgeOutput.Visible = ShowClearOutputCheckbox
        ' The checkbox starts checked only when shown, so a hidden box always reads unchecked.
        chkPurgeOutput.Checked = ShowClearOutputCheckbox

        Dim _toolTip As New ToolTip()
        _toolTip.SetToolTip(chkPurgeOutput, "If checked, output from the current case will be purged. Otherwise the current output will preserved.")

    End Sub

    Private Sub Btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' On a form shown with ShowDialog, setting DialogResult closes it and returns this value.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

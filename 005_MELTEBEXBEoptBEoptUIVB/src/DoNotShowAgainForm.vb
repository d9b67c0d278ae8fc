Imports MELTEBEX.BEopt.BEoptCommon

''' <summary>
''' A message with a "Do not show this again" check box; the caller reads DoNotShowAgain after
''' the dialog closes.
''' </summary>
Public Class DoNotShowAgainForm
    Inherits Form

    Protected ReadOnly lblMessage As New Label With {.AutoSize = False, .Dock = DockStyle.Fill, .Padding = New Padding(10)}
    Protected ReadOnly chkDoNotShowAgain As New CheckBox With {.Text = "Do not show this again", .AutoSize = True, .Left = 12, .Top = 12}
    Protected ReadOnly OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Width = 80}
    Protected ReadOnly Cancel_Button As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Width = 80}

    Public Sub New(ByVal message As String, ByVal title As String, ByVal showCancelButton As Boolean)
        Me.Text = title
        Me.ClientSize = New Size(420, 170)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        lblMessage.Text = message
        Dim bottom As New Panel With {.Dock = DockStyle.Bottom, .Height = 44}
        ' With a client width of 420, OK sits at x 240 and Cancel at x 328; both are 80 px wide,
        ' leaving an 8 px gap and a 12 px right margin.
        OK_Button.Location = New Point(Me.ClientSize.Width - 180, 10)
        Cancel_Button.Location = New Point(Me.ClientSize.Width - 92, 10)
        ' Without Cancel, OK moves into Cancel's slot at x 328 so it stays right-aligned.
        If Not showCancelButton Then OK_Button.Left = Cancel_Button.Left
        Cancel_Button.Visible = showCancelButton
        bottom.Controls.AddRange({chkDoNotShowAgain, OK_Button, Cancel_Button})
        ' The label is added before the bottom panel because WinForms docks the last-added control
        ' first, so the panel takes its 44 px strip and the Fill label gets the rest.
        Me.Controls.Add(lblMessage)
        Me.Controls.Add(bottom)
        Me.AcceptButton = OK_Button
        ' Without Cancel, Escape maps to OK, so it still closes the dialog, with an OK result.
        Me.CancelButton = If(showCancelButton, Cancel_Button, OK_Button)
    End Sub

    Public ReadOnly Property DoNotShowAgain As Boolean
        Get
            Return chkDoNotShowAgain.Checked
        End Get
    End Property
End Class

''' <summary>
''' Shown before a run: the costs are estimates. Ticking the box stops it being shown.
''' </summary>
Public Class CostWarning
    Inherits DoNotShowAgainForm

    Public Sub New()
        ' False hides Cancel, so OK is the only way to close the dialog.
        MyBase.New("Costs in the library are national average estimates. Review and adjust the option costs (Option Manager) to reflect your project before relying on the cost results.", "BEopt Cost Warning", False)
    End Sub

    ''' <summary>
    ''' The base runs first so FormClosed subscribers see the close before the setting is saved. The
    ''' setting is only ever set to True here, so unticking the box never clears it.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If DoNotShowAgain Then
            Properties.Settings.Default.DoNotAskAgainCostWarning = True
            Properties.Settings.Default.Save()
        End If
    End Sub
End Class

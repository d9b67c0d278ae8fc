Imports MELTEBEX.BEopt.BEoptCommon

''' <summary>
''' Finds a utility rate in the bundled list by a part of its name and selects it in the Site
''' screen's rate list. A case with results shows the list without changing it.
''' </summary>
Public Class UtilityRateChooser
    Inherits Form

    ''' <summary>
    ''' The Site screen's rate combo box. The dialog writes the chosen rate straight into it, so the
    ''' caller reads nothing back after ShowDialog.
    ''' </summary>
    Private ReadOnly _rateCombo As ComboBox
    Private ReadOnly _allRates As IList(Of String)
    Private WithEvents txtLookup As New TextBox With {.Dock = DockStyle.Top}
    Private WithEvents lstRates As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Private WithEvents OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private ReadOnly Cancel_Button As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New(ByVal rateCombo As ComboBox, ByVal caseHasOutput As Boolean, ByVal parentFont As Font, ByVal allRates As IList(Of String))
        _rateCombo = rateCombo
        _allRates = allRates
        Me.Font = parentFont
        Me.Text = "Utility Rate Lookup"
        Me.ClientSize = New Size(480, 360)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        buttons.Controls.AddRange({OK_Button, Cancel_Button})
        Me.Controls.AddRange({lstRates, New Label With {.Text = "Part of the rate name:", .Dock = DockStyle.Top, .AutoSize = True}, buttons})
        Me.Controls.Add(txtLookup)
        txtLookup.BringToFront()
        ' lstRates is brought to the front last so that, as the Fill control, it takes only the
        ' space the top and bottom docked controls leave.
        lstRates.BringToFront()
        ' For a case with output, OK is disabled, so the combo cannot be changed; Cancel or Escape
        ' still closes the dialog.
        OK_Button.Enabled = Not caseHasOutput
        Me.AcceptButton = OK_Button
        Me.CancelButton = Cancel_Button
        FillList()
        If rateCombo.SelectedItem IsNot Nothing Then lstRates.SelectedItem = rateCombo.SelectedItem
    End Sub

    Private Sub FillList()
        ' A blank or whitespace lookup lists every rate. Otherwise matching is a case-insensitive
        ' substring test, so "res" keeps "Residential Time-of-Use".
        Dim lookup As String = txtLookup.Text.Trim()
        lstRates.BeginUpdate()
        ' FillList runs on every keystroke. Clearing the list also drops any selection made before
        ' the filter changed.
        lstRates.Items.Clear()
        For Each rate As String In _allRates
            If lookup.Length = 0 OrElse rate.IndexOf(lookup, StringComparison.OrdinalIgnoreCase) >= 0 Then lstRates.Items.Add(rate)
        Next
        lstRates.EndUpdate()
    End Sub

    Private Sub TxtLookup_TextChanged(sender As Object, e As EventArgs) Handles txtLookup.TextChanged
        FillList()
    End Sub

    Private Sub LstRates_DoubleClick(sender As Object, e As EventArgs) Handles lstRates.DoubleClick
        ' Double-click counts as OK only when OK is enabled. PerformClick runs OK_Button_Click,
        ' and the button's DialogResult closes the form.
        If OK_Button.Enabled Then OK_Button.PerformClick()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' If nothing is selected, the dialog still closes as OK and the combo keeps its
            ' current rate.
            If lstRates.SelectedItem IsNot Nothing Then _rateCombo.SelectedItem = lstRates.SelectedItem
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
End Class

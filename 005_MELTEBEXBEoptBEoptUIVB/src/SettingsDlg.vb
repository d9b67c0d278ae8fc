Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Properties

''' <summary>
''' The user settings a person may change (Tools > Settings). OK saves them; Cancel leaves them.
''' </summary>
Public Class SettingsDlg
    Inherits Form

    ''' <summary>
    ''' The maximum is at least 1, so it never falls below the minimum, even when
    ''' Environment.ProcessorCount reports fewer than one.
    ''' </summary>
    Private ReadOnly nudProcessors As New NumericUpDown With {.Minimum = 1, .Maximum = Math.Max(1, Environment.ProcessorCount)}
    Private ReadOnly cmbTimestep As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly cmbTimeseriesFrequency As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtEPWdir As New TextBox With {.Width = 260}
    Private WithEvents btnBrowse As New Button With {.Text = "...", .Width = 30}
    Private ReadOnly chkPreserveSimulationFiles As New CheckBox With {.Text = "Keep simulation files after a run", .AutoSize = True}
    Private ReadOnly chkAutoSave As New CheckBox With {.Text = "Save the project after each run", .AutoSize = True}
    Private ReadOnly chkAskProjectType As New CheckBox With {.Text = "Ask for the project type on a new project", .AutoSize = True}
    Private ReadOnly chkCostWarning As New CheckBox With {.Text = "Show the cost warning before a run", .AutoSize = True}
    Private ReadOnly chkPierBeamWarning As New CheckBox With {.Text = "Show the foundation change warning", .AutoSize = True}
    ''' <summary>
    ''' Because DialogResult is OK, the form closes after the Click handler returns, unless the
    ''' handler sets it back to None.
    ''' </summary>
    Private WithEvents OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly Cancel_Button As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' The caller's font is copied so the dialog's text matches the window that opens it.
    ''' </summary>
    Public Sub New(ByVal parentFont As Font)
        Me.Font = parentFont
        Me.Text = "Settings"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.AutoSize = True
        Me.AutoSizeMode = AutoSizeMode.GrowAndShrink

        ' Each AddRow call fills one row with a label in the first column and a control in the
        ' second. The checkboxes and the button panel span both columns.
        Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(10), .Dock = DockStyle.Fill}
        Dim weatherPanel As New FlowLayoutPanel With {.AutoSize = True, .Margin = New Padding(0)}
        weatherPanel.Controls.AddRange({txtEPWdir, btnBrowse})
        ' With right-to-left flow, Cancel is added first and sits at the far right, with OK to its
        ' left.
        Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Anchor = AnchorStyles.Right}
        buttons.Controls.AddRange({Cancel_Button, OK_Button})
        AddRow(layout, "Processors used for simulations:", nudProcessors)
        AddRow(layout, "Simulation timestep (minutes):", cmbTimestep)
        AddRow(layout, "Timeseries output frequency:", cmbTimeseriesFrequency)
        AddRow(layout, "Weather file folder:", weatherPanel)
        For Each chk As CheckBox In {chkPreserveSimulationFiles, chkAutoSave, chkAskProjectType, chkCostWarning, chkPierBeamWarning}
            layout.Controls.Add(chk)
            layout.SetColumnSpan(chk, 2)
        Next
        layout.Controls.Add(buttons)
        layout.SetColumnSpan(buttons, 2)
        Me.Controls.Add(layout)
        ' Enter clicks OK and Esc clicks Cancel.
        Me.AcceptButton = OK_Button
        Me.CancelButton = Cancel_Button

        ' The items are stored as boxed Integers. That lets the SelectedItem assignment below
        ' match a stored timestep, and lets CInt read it back on OK.
        For Each minutes As Integer In {1, 2, 3, 4, 5, 6, 10, 12, 15, 20, 30, 60}
            cmbTimestep.Items.Add(minutes)
        Next
        cmbTimeseriesFrequency.Items.AddRange({"timestep", "hourly", "daily", "monthly"})

        With Settings.Default
            ' The stored value is clamped to 1..Maximum because NumericUpDown rejects out-of-range
            ' values. For example, 16 saved on an 8-core machine shows as 8, and 0 shows as 1.
            nudProcessors.Value = Math.Min(nudProcessors.Maximum, Math.Max(1, .NumberProcessors))
            ' If the stored value is not in the list, nothing is selected. OK then leaves the
            ' setting unchanged.
            cmbTimestep.SelectedItem = .EPtimestep
            cmbTimeseriesFrequency.SelectedItem = .EPtimeseriesFrequency
            txtEPWdir.Text = .EPWdir
            chkPreserveSimulationFiles.Checked = .PreserveSimulationFiles
            chkAutoSave.Checked = .AutoSaveProject
            ' The checkbox asks whether to show the prompt, while the setting stores "do not ask",
            ' so the value is inverted here. OK inverts it back.
            chkAskProjectType.Checked = Not .DoNotAskAgainSplash
            chkCostWarning.Checked = Not .DoNotAskAgainCostWarning
            chkPierBeamWarning.Checked = .ShowPierBeamWarning
        End With
    End Sub

    ''' <summary>
    ''' Controls fill the two-column table in order, so each call adds exactly one row: the label,
    ''' then the control.
    ''' </summary>
    Private Shared Sub AddRow(ByVal layout As TableLayoutPanel, ByVal label As String, ByVal ctl As Control)
        layout.Controls.Add(New Label With {.Text = label, .AutoSize = True, .Anchor = AnchorStyles.Left})
        layout.Controls.Add(ctl)
    End Sub

    Private Sub BtnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The browser opens at the folder currently typed. A cancelled browse leaves the text
            ' as it was.
            Using fbd As New FolderBrowserDialog With {.SelectedPath = txtEPWdir.Text}
                If fbd.ShowDialog(Me) = DialogResult.OK Then txtEPWdir.Text = fbd.SelectedPath
            End Using
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The folder is checked before anything is written, so an invalid folder saves none of
            ' the settings. Empty text also fails this check.
            If Not IO.Directory.Exists(txtEPWdir.Text) Then
                MessageBox.Show(Me, "The weather file folder does not exist.", "Settings", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Setting DialogResult to None keeps the dialog open so the user can correct the
                ' folder.
                Me.DialogResult = DialogResult.None
                Return
            End If
            With Settings.Default
                .NumberProcessors = CInt(nudProcessors.Value)
                ' A Nothing selection keeps the previously saved timestep or frequency.
                If cmbTimestep.SelectedItem IsNot Nothing Then .EPtimestep = CInt(cmbTimestep.SelectedItem)
                If cmbTimeseriesFrequency.SelectedItem IsNot Nothing Then .EPtimeseriesFrequency = CStr(cmbTimeseriesFrequency.SelectedItem)
                .EPWdir = txtEPWdir.Text
                .PreserveSimulationFiles = chkPreserveSimulationFiles.Checked
                .AutoSaveProject = chkAutoSave.Checked
                .DoNotAskAgainSplash = Not chkAskProjectType.Checked
                .DoNotAskAgainCostWarning = Not chkCostWarning.Checked
                .ShowPierBeamWarning = chkPierBeamWarning.Checked
                ' Until Save runs, the new values exist only in memory for this session.
                .Save()
            End With
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
End Class

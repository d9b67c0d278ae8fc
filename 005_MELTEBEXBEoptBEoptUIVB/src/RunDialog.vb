' Shows a modal list of building cases to simulate, one table row per case, so the user can pick
' which ones to run and set each one's options. The caller builds the rows with AddRow before the
' form loads. Load then adds the bold header row, sets the column widths and runs the header
' checkbox, which checks every error-free row. Columns are shown or hidden depending on whether
' any case is an optimization. The Run button checks every visible stop-at entry before closing
' with OK, and the caller reads DialogResult to decide what to run.
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.CommonMethods
Imports MELTEBEX.BEopt.ObjLibCS

Public Class RunDialog
    Private ReadOnly _mainForm As Form
    Private ReadOnly _runChkBoxHdg As New CheckBox
    Private ReadOnly _caseNameLblHdg As New Label
    Private ReadOnly _typeLblHdg As New Label
    Private ReadOnly _stopAtLblHdg As New Label
    Private ReadOnly _optimizeXLblHdg As New Label
    Private ReadOnly _optimizeYLblHdg As New Label
    Private ReadOnly _timeseriesOutputLblHdg As New Label
    Private ReadOnly _timestepLblHdg As New Label
    Private ReadOnly _tooltip As New ToolTip()
    ''' <summary>
    ''' One entry per case row, in the order AddRow was called. Entry i sits in layout panel row i +
    ''' 1, because row 0 holds the headers, and RunChkBoxHdg_CheckedChanged relies on that offset.
    ''' </summary>
    Private ReadOnly _dlgRows As New List(Of RunDlgRow)
    ''' <summary>
    ''' Column positions are all zero until SetColumnIndices runs, which is why every method that
    ''' places or reads cells calls it first.
    ''' </summary>
    Private colRun, colCaseName, colType, colDView, colTimestep, colOptimizeY, colOptimizeX, colStop As Integer
    ''' <summary>
    ''' These widths are assigned as Percent column styles in Load. Together they add up to 85.34,
    ''' not 100.
    ''' </summary>
    Private Const colRunWidth As Single = 6.67
    Private Const colCaseNameWidth As Single = 16.67
    Private Const colTypeWidth As Single = 10.0
    Private Const colDViewWidth As Single = 6.0
    Private Const colTimestepWidth As Single = 9.0
    Private Const colOptimizeYWidth As Single = 12.0
    Private Const colOptimizeXWidth As Single = 12.0
    Private Const colStopWidth As Single = 13.0
    Private ReadOnly _timeseriesOutputTooltip As String = "Generate timeseries output upfront for DView visualization. Only available" & Environment.NewLine & _
                                                          "for design and small parametric cases."
    Private ReadOnly _stopAtTooltip As String = "The optimization stopping constraint."
    Private ReadOnly _optimizeXTooltip As String = "The x-axis metric to optimize over."
    Private ReadOnly _optimizeYTooltip As String = "The y-axis metric to optimize over."
    Private ReadOnly _timestepTooltip As String = "The timestep can be 1 to 60 minutes (Recommendations: 10 mins or less in general; 3 mins or less for cases with PCMs)."
    Public LoadSettingsCloudComputingTab As Boolean = False
    ''' <summary>
    ''' Rejects the click if any visible stop-at box holds text that is neither one of its list
    ''' items nor a number once "%" is removed. For example, "5%" becomes "5" and is accepted, while
    ''' "five" moves focus to that box, shows a warning and leaves the dialog open. Only the first
    ''' bad row is reported.
    ''' </summary>
    Private Sub RunBtn_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles runBtn.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            Dim myValueF As Single
            For Each aRow As RunDlgRow In _dlgRows
                ' Stop-at boxes in hidden columns are skipped. UpdateVisibleColumns hides that
                ' column when no case is an optimization.
                If aRow.StopAtCmbBox.Visible Then
                    If Not aRow.StopAtCmbBox.Items.Contains(aRow.StopAtCmbBox.Text) Then
                        ' The parsed value goes to a throwaway variable. The parse is only a
                        ' format check, and the text itself is left as typed.
                        If Not Single.TryParse(aRow.StopAtCmbBox.Text.Replace("%", ""), myValueF) Then
                            aRow.StopAtCmbBox.Focus()
                            MessageBox.Show("Invalid optimization stopping constraint specified.", "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If
                End If
            Next
            ' DialogResult must be set before Close so the caller's ShowDialog returns OK rather
            ' than Cancel.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub HelpBtn_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles HelpBtn.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            GoToHelp("running_beopt.html#run-dialog")
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Fixes the layout order of the eight columns. Every Controls.Add, ColumnStyles lookup and
    ''' visibility pass uses these indices, so reordering columns only needs a change here.
    ''' </summary>
    Private Sub SetColumnIndices()
        colRun = 0
        colCaseName = 1
        colType = 2
        colDView = 3
        colTimestep = 4
        colOptimizeY = 5
        colOptimizeX = 6
        colStop = 7
    End Sub
    ''' <summary>
    ''' Expects AddRow to have been called for every case before the form is shown. The row count
    ''' decides whether the header checkbox exists, and the header toggle walks rows that must
    ''' already be in the panel.
    ''' </summary>
    Private Sub RunDialog_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
        Try

            SetColumnIndices()

            msgInstructLabel.Text = "Please select the cases to run:"

            ' Run stays disabled until SetRunBtnState, near the end of Load, sees at least one
            ' checked row.
            runBtn.Enabled = False   'Disable the "Run" button initially, will enable if a case is selected to run

            ' The select-all checkbox is only created when there are two or more rows. With one
            ' row, the header cell above the run column stays empty.
            If _dlgRows.Count > 1 Then
                _runChkBoxHdg.Text = ""
                _runChkBoxHdg.CheckAlign = ContentAlignment.BottomRight
                _runChkBoxHdg.Dock = DockStyle.Fill
                _runChkBoxHdg.Anchor = AnchorStyles.Bottom
                ' Removing the handler before adding it keeps a second Load from subscribing it
                ' twice, which would run the toggle twice per click.
                RemoveHandler _runChkBoxHdg.CheckedChanged, AddressOf RunChkBoxHdg_CheckedChanged
                AddHandler _runChkBoxHdg.CheckedChanged, AddressOf RunChkBoxHdg_CheckedChanged
                ' Changing Checked from its default of False to True raises CheckedChanged. That
                ' runs the toggle once at load, checking and enabling every row without geometry
                ' errors.
                _runChkBoxHdg.Checked = True
                _tooltip.SetToolTip(_runChkBoxHdg, "Enable all cases for simulations.")
            End If

            _caseNameLblHdg.Text = "Case Name"
            _caseNameLblHdg.TextAlign = ContentAlignment.MiddleLeft
            _caseNameLblHdg.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            ' Each header font is built from Me.Font, which the constructor set to the parent
            ' form's font, so headers match the rest of the dialog in bold underline.
            _caseNameLblHdg.Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold Or FontStyle.Underline)

            _typeLblHdg.Text = "Type"
            _typeLblHdg.TextAlign = ContentAlignment.MiddleCenter
            _typeLblHdg.Anchor = AnchorStyles.Bottom
            _typeLblHdg.Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold Or FontStyle.Underline)

            _timeseriesOutputLblHdg.Text = "DView"
            _timeseriesOutputLblHdg.TextAlign = ContentAlignment.MiddleCenter
            _timeseriesOutputLblHdg.Anchor = AnchorStyles.Bottom
            _timeseriesOutputLblHdg.Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold Or FontStyle.Underline)
            _tooltip.SetToolTip(_timeseriesOutputLblHdg, _timeseriesOutputTooltip)

            _timestepLblHdg.Text = "Timestep"
            _timestepLblHdg.TextAlign = ContentAlignment.MiddleCenter
            _timestepLblHdg.Anchor = AnchorStyles.Bottom
            _timestepLblHdg.Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold Or FontStyle.Underline)
            _tooltip.SetToolTip(_timestepLblHdg, _timestepTooltip)

            _optimizeYLblHdg.Text = "Y-Axis Metric"
            _optimizeYLblHdg.TextAlign = ContentAlignment.MiddleCenter
            _optimizeYLblHdg.Anchor = AnchorStyles.Bottom
            _optimizeYLblHdg.Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold Or FontStyle.Underline)
            _tooltip.SetToolTip(_optimizeYLblHdg, _optimizeYTooltip)

            _optimizeXLblHdg.Text = "X-Axis Metric"
            _optimizeXLblHdg.TextAlign = ContentAlignment.MiddleCenter
            _optimizeXLblHdg.Anchor = AnchorStyles.Bottom
            _optimizeXLblHdg.Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold Or FontStyle.Underline)
            _tooltip.SetToolTip(_optimizeXLblHdg, _optimizeXTooltip)

            _stopAtLblHdg.Text = "Stop at"
            _stopAtLblHdg.TextAlign = ContentAlignment.MiddleCenter
            _stopAtLblHdg.Anchor = AnchorStyles.Bottom
            _stopAtLblHdg.Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold Or FontStyle.Underline)
            _tooltip.SetToolTip(_stopAtLblHdg, _stopAtTooltip)
            ' Sizes the header row from the label height plus a 2-pixel margin. TableLayoutAddRow
            ' later adds this row's height into the panel height.
            runListLayoutPanel.RowStyles(0).Height = _stopAtLblHdg.Height + 2

            If _dlgRows.Count > 1 Then
                runListLayoutPanel.Controls.Add(_runChkBoxHdg, colRun, 0)
            End If
            runListLayoutPanel.Controls.Add(_caseNameLblHdg, colCaseName, 0)
            runListLayoutPanel.Controls.Add(_typeLblHdg, colType, 0)
            runListLayoutPanel.Controls.Add(_timeseriesOutputLblHdg, colDView, 0)
            runListLayoutPanel.Controls.Add(_timestepLblHdg, colTimestep, 0)
            runListLayoutPanel.Controls.Add(_optimizeYLblHdg, colOptimizeY, 0)
            runListLayoutPanel.Controls.Add(_optimizeXLblHdg, colOptimizeX, 0)
            runListLayoutPanel.Controls.Add(_stopAtLblHdg, colStop, 0)

            ' Every column becomes Percent, including any beyond the eight named ones, which keep
            ' whatever width they already had.
            For iColumn As Integer = 0 To runListLayoutPanel.ColumnCount - 1
                runListLayoutPanel.ColumnStyles(iColumn).SizeType = SizeType.Percent
            Next
            runListLayoutPanel.ColumnStyles(colRun).Width = colRunWidth
            runListLayoutPanel.ColumnStyles(colCaseName).Width = colCaseNameWidth
            runListLayoutPanel.ColumnStyles(colType).Width = colTypeWidth
            runListLayoutPanel.ColumnStyles(colDView).Width = colDViewWidth
            runListLayoutPanel.ColumnStyles(colTimestep).Width = colTimestepWidth
            runListLayoutPanel.ColumnStyles(colOptimizeY).Width = colOptimizeYWidth
            runListLayoutPanel.ColumnStyles(colOptimizeX).Width = colOptimizeXWidth
            runListLayoutPanel.ColumnStyles(colStop).Width = colStopWidth

            SetRunBtnState()
            ' Must run after the headers are placed, because in the non-optimization case it reads
            ' the timestep header's right edge to size the form.
            UpdateVisibleColumns()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the warning only when adding the first row. A later row without geometry errors never
    ''' clears a warning set by an earlier row, so one bad case keeps the red message.
    ''' </summary>
    Public Sub AddRow(ByRef someCase As BEoptCase, ByVal someCaseTabNum As Integer)
        If _dlgRows.Count = 0 Then
            'First row; clear old warning message if necessary
            msgWarnLabel.Text = String.Empty
        End If

        Dim aRow As New RunDlgRow(someCase, someCaseTabNum, Me)
        _dlgRows.Add(aRow)  'add to list
        TableLayoutAddRow(aRow)
        If someCase.DwgGeo.GeometryErrorID > 0 Then
            msgWarnLabel.Text = "* See errors on Geometry Screen."
            msgWarnLabel.ForeColor = System.Drawing.Color.Red
        End If
    End Sub
    ''' <summary>
    ''' Appends a row style and bumps RowCount together so the new controls land in the last row
    ''' index. The panel height becomes the sum of all row heights, and the form grows by just the
    ''' new row. For example, a 17-pixel checkbox gives a 23-pixel row, so the form gets 23 pixels
    ''' taller.
    ''' </summary>
    Private Sub TableLayoutAddRow(ByRef aRow As RunDlgRow)
        SetColumnIndices()

        ' Add a new row to layout panel
        runListLayoutPanel.RowStyles.Add(New RowStyle())
        runListLayoutPanel.RowCount += 1

        _tooltip.SetToolTip(aRow.TimeseriesOutputChkBx, _timeseriesOutputTooltip)
        _tooltip.SetToolTip(aRow.TimestepCmbBox, _timestepTooltip)
        _tooltip.SetToolTip(aRow.StopAtCmbBox, _stopAtTooltip)
        _tooltip.SetToolTip(aRow.OptimizeXCmbBox, _optimizeXTooltip)
        _tooltip.SetToolTip(aRow.OptimizeYCmbBox, _optimizeYTooltip)
        _tooltip.SetToolTip(aRow.RunCheckBox, "Enable this case for simulations.")
        ' The case name label gets its own text as its tooltip.
        _tooltip.SetToolTip(aRow.CaseNameLbl, aRow.CaseNameLbl.Text)

        runListLayoutPanel.Controls.Add(aRow.RunCheckBox, colRun, runListLayoutPanel.RowCount - 1)
        runListLayoutPanel.Controls.Add(aRow.CaseNameLbl, colCaseName, runListLayoutPanel.RowCount - 1)
        runListLayoutPanel.Controls.Add(aRow.TypeLbl, colType, runListLayoutPanel.RowCount - 1)
        runListLayoutPanel.Controls.Add(aRow.TimeseriesOutputChkBx, colDView, runListLayoutPanel.RowCount - 1)
        runListLayoutPanel.Controls.Add(aRow.TimestepCmbBox, colTimestep, runListLayoutPanel.RowCount - 1)
        runListLayoutPanel.Controls.Add(aRow.OptimizeYCmbBox, colOptimizeY, runListLayoutPanel.RowCount - 1)
        runListLayoutPanel.Controls.Add(aRow.OptimizeXCmbBox, colOptimizeX, runListLayoutPanel.RowCount - 1)
        runListLayoutPanel.Controls.Add(aRow.StopAtCmbBox, colStop, runListLayoutPanel.RowCount - 1)
        runListLayoutPanel.RowStyles(runListLayoutPanel.RowCount - 1).Height = aRow.RunCheckBox.Height + 6

        'Adjust the height of the runListLayoutPanel
        Dim cumRowHeight As Integer = 0
        For i As Integer = 0 To runListLayoutPanel.RowCount - 1
            cumRowHeight += runListLayoutPanel.RowStyles(i).Height
        Next
        runListLayoutPanel.Height = cumRowHeight

        'Increase the overall height of form
        Me.Height += runListLayoutPanel.RowStyles(runListLayoutPanel.RowCount - 1).Height
    End Sub
    ''' <summary>
    ''' Applies the header's checked state to every data row that has no geometry errors. It sets
    ''' the row's run checkbox and enables or disables the other cells in that row, skipping empty
    ''' cells. Rows with geometry errors are left exactly as they were.
    ''' </summary>
    Private Sub RunChkBoxHdg_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & ToBEoptString(sender))
            Dim tf As Boolean = _runChkBoxHdg.Checked
            For curRow As Integer = 1 To runListLayoutPanel.RowCount - 1
                ' Panel row curRow maps to _dlgRows(curRow - 1) because row 0 is the header row.
                If Not _dlgRows(curRow - 1).HasGeoErrors Then
                    CType(runListLayoutPanel.GetControlFromPosition(0, curRow), CheckBox).Checked = tf
                    For colNum As Integer = 1 To runListLayoutPanel.ColumnCount
                        If runListLayoutPanel.GetControlFromPosition(colNum, curRow) IsNot Nothing Then
                            runListLayoutPanel.GetControlFromPosition(colNum, curRow).Enabled = tf
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Run is enabled only while at least one row's run checkbox is checked. With no rows it stays
    ''' disabled.
    ''' </summary>
    Public Sub SetRunBtnState()
        Dim enable As Boolean = False
        For Each dlgRow As RunDlgRow In DlgRows
            If dlgRow.RunCheckBox.Checked Then enable = True
        Next
        runBtn.Enabled = enable
    End Sub
    Public ReadOnly Property DlgRows() As List(Of RunDlgRow)
        Get
            Return _dlgRows
        End Get
    End Property
    ''' <summary>
    ''' Stops at the first optimization row. It is False when there are no rows.
    ''' </summary>
    Private ReadOnly Property HasOptimizationCase() As Boolean 'Returns True if any case is set to Optimization AnalysisMode
        Get
            For Each aRow As RunDlgRow In _dlgRows
                If aRow.AnalysisMode.Index = AnalysisModeEnum.Optimization Then Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Sizes the form and sets which columns show. With an optimization case, firstInvisibleColumn
    ''' is ColumnCount + 1, so every column index is below it and all columns show. Otherwise the
    ''' columns from Y-Axis Metric onward are hidden. In that case the form ends at the timestep
    ''' header plus four left margins: with a right edge of 400 and a margin of 12, the width is
    ''' 448.
    ''' </summary>
    Private Sub UpdateVisibleColumns()
        Try
            SetColumnIndices()

            Dim firstInvisibleColumn As Integer = -1
            If HasOptimizationCase Then
                Me.Width = runListLayoutPanel.Right + runListLayoutPanel.Left * 4    'Set the form width
                firstInvisibleColumn = runListLayoutPanel.ColumnCount + 1
            Else
                Me.Width = runListLayoutPanel.GetControlFromPosition(colTimestep, 0).Right + runListLayoutPanel.Left * 4    'Set the form width
                firstInvisibleColumn = colOptimizeY
            End If
            For iColumn As Integer = 0 To runListLayoutPanel.ColumnCount - 1
                For iRow As Integer = 0 To runListLayoutPanel.RowCount - 1
                    If runListLayoutPanel.GetControlFromPosition(iColumn, iRow) IsNot Nothing Then
                        runListLayoutPanel.GetControlFromPosition(iColumn, iRow).Visible = (iColumn < firstInvisibleColumn)
                    End If
                Next
            Next

            ' Centers horizontally on the owning form. For example, with an owner at Left 100 and
            ' width 1000 and a dialog width of 500, Left becomes 100 + 500 - 250 = 350. The
            ' vertical position is not changed.
            Me.Left = _mainForm.Left + _mainForm.Width / 2 - Me.Width / 2    'center dialog on parent form

            runBtn.Focus()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' MainForm is kept only for centering in UpdateVisibleColumns. parentFont becomes the base for
    ''' the header fonts built in Load.
    ''' </summary>
    Public Sub New(ByVal MainForm As Form, ByVal parentFont As System.Drawing.Font)
        Me.Font = parentFont

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            _mainForm = MainForm
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RunDialog_Activated(ByVal sender As System.Object, ByVal e As EventArgs) Handles Me.Activated
        ' This runs on every activation, not only the first, so focus returning from another
        ' window also clears the selection in each stop-at box.
        For Each dlgRunRow As RunDlgRow In _dlgRows
            dlgRunRow.StopAtCmbBox.SelectionLength = 0
        Next
        'In Windows Forms 1.1, by default, the input text in a combo box is automatically selected when it is activated. If SelectionLength is explicitly set to 0 in ComboBox.Activated, then the input text will not be selected.
    End Sub

End Class

''' <summary>
''' A dialog that shows a caller-supplied title, instructions and one checkbox, plus an optional
''' year picker listing 1 through a retrofit analysis period. The constructor fills the controls and
''' shows or hides the year row. The Load handler then resizes the instructions and stacks the
''' checkbox, the optional year row and the form height below them. OK and Cancel log the click and
''' close the form with the matching DialogResult. Every handler catches exceptions and reports them
''' through the shared error form.
''' </summary>
Public Class HourlyOutputDialog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' ShowDialog returns OK to the caller. Cancel returns Cancel the same way.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub New(ByVal Title As String, ByVal Instructions As String, ByVal checkbox1Text As String, ByVal checkbox1checked As Boolean, ByVal checkbox1enabled As Boolean, ByVal parentFont As Font, Optional ByVal RetrofitAnalysisPeriod As Integer? = Nothing)
        ' The parent font is assigned before InitializeComponent, so the controls are created
        ' under that font.
        Me.Font = parentFont
        InitializeComponent()
        Try
            'Set Title and Instructions
            Me.Text = Title
            Me.LblInstructions.Text = Instructions
            Me.chkChoice1.Text = checkbox1Text
            Me.chkChoice1.Checked = checkbox1checked
            Me.chkChoice1.Enabled = checkbox1enabled

            'Set Analysis Years
            If Not RetrofitAnalysisPeriod.HasValue Then
                Me.lbl_AnalysisYear.Visible = False
                Me.cmb_AnalysisYear.Visible = False
            Else
                Me.lbl_AnalysisYear.Visible = True
                Me.cmb_AnalysisYear.Visible = True
                Me.cmb_AnalysisYear.Items.Clear()
                For year As Integer = 1 To RetrofitAnalysisPeriod.Value
                    Me.cmb_AnalysisYear.Items.Add(year)
                Next
                ' Preselects the last year. For example, a period of 30 fills items 1 to 30 and
                ' selects 30.
                Me.cmb_AnalysisYear.SelectedItem = RetrofitAnalysisPeriod
            End If
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub HourlyOutputDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs at load: the instructions label takes its text's size wrapped within its
            ' 350-pixel maximum width (Mono does not wrap an auto-sized label), so the checkbox
            ' clears instructions of any length.
            Me.LblInstructions.AutoSize = False
            Me.LblInstructions.Size = TextRenderer.MeasureText(LblInstructions.Text, LblInstructions.Font, LblInstructions.MaximumSize, TextFormatFlags.WordBreak)
            ' Leaves a 22-pixel gap below the measured instructions.
            Me.chkChoice1.Top = Me.LblInstructions.Top + LblInstructions.Height + 22
            If Me.lbl_AnalysisYear.Visible Then
                Me.lbl_AnalysisYear.Top = Me.chkChoice1.Top + chkChoice1.Height + 8
                ' The combo is placed 3 pixels above the label's top.
                Me.cmb_AnalysisYear.Top = Me.lbl_AnalysisYear.Top - 3
                ' The form ends 90 pixels below the lowest visible row. For example, a row with
                ' top 120 and height 13 gives a form height of 223.
                Me.Height = Me.lbl_AnalysisYear.Top + lbl_AnalysisYear.Height + 90
            Else
                Me.Height = Me.chkChoice1.Top + chkChoice1.Height + 90
            End If
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
End Class

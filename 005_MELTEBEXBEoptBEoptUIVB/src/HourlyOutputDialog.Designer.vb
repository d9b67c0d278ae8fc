<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HourlyOutputDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.LblInstructions = New System.Windows.Forms.Label()
        Me.chkChoice1 = New System.Windows.Forms.CheckBox()
        Me.lbl_AnalysisYear = New System.Windows.Forms.Label()
        Me.cmb_AnalysisYear = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(222, 72)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'LblInstructions
        '
        Me.LblInstructions.AutoSize = True
        Me.LblInstructions.Location = New System.Drawing.Point(12, 9)
        Me.LblInstructions.MaximumSize = New System.Drawing.Size(350, 0)
        Me.LblInstructions.Name = "LblInstructions"
        Me.LblInstructions.Size = New System.Drawing.Size(39, 13)
        Me.LblInstructions.TabIndex = 1
        Me.LblInstructions.Text = "Label1"
        '
        'chkChoice1
        '
        Me.chkChoice1.AutoSize = True
        Me.chkChoice1.Location = New System.Drawing.Point(35, 40)
        Me.chkChoice1.Name = "chkChoice1"
        Me.chkChoice1.Size = New System.Drawing.Size(81, 17)
        Me.chkChoice1.TabIndex = 2
        Me.chkChoice1.Text = "CheckBox1"
        Me.chkChoice1.UseVisualStyleBackColor = True
        '
        'lbl_AnalysisYear
        '
        Me.lbl_AnalysisYear.AutoSize = True
        Me.lbl_AnalysisYear.Location = New System.Drawing.Point(32, 85)
        Me.lbl_AnalysisYear.Name = "lbl_AnalysisYear"
        Me.lbl_AnalysisYear.Size = New System.Drawing.Size(84, 13)
        Me.lbl_AnalysisYear.TabIndex = 4
        Me.lbl_AnalysisYear.Text = "Year of analysis:"
        '
        'cmb_AnalysisYear
        '
        Me.cmb_AnalysisYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_AnalysisYear.FormattingEnabled = True
        Me.cmb_AnalysisYear.Location = New System.Drawing.Point(122, 82)
        Me.cmb_AnalysisYear.Name = "cmb_AnalysisYear"
        Me.cmb_AnalysisYear.Size = New System.Drawing.Size(54, 21)
        Me.cmb_AnalysisYear.TabIndex = 5
        '
        'HourlyOutputDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(380, 113)
        Me.Controls.Add(Me.cmb_AnalysisYear)
        Me.Controls.Add(Me.lbl_AnalysisYear)
        Me.Controls.Add(Me.chkChoice1)
        Me.Controls.Add(Me.LblInstructions)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HourlyOutputDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Dialog1"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents LblInstructions As System.Windows.Forms.Label
    Friend WithEvents chkChoice1 As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_AnalysisYear As System.Windows.Forms.Label
    Friend WithEvents cmb_AnalysisYear As System.Windows.Forms.ComboBox

End Class

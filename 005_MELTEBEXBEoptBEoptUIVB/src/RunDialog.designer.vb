<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RunDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RunDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.runBtn = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.HelpBtn = New System.Windows.Forms.Button()
        Me.runListLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.msgWarnLabel = New System.Windows.Forms.Label()
        Me.msgInstructLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33433!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33433!))
        Me.TableLayoutPanel1.Controls.Add(Me.runBtn, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(635, 125)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(136, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'runBtn
        '
        Me.runBtn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.runBtn.Location = New System.Drawing.Point(3, 3)
        Me.runBtn.Name = "runBtn"
        Me.runBtn.Size = New System.Drawing.Size(62, 23)
        Me.runBtn.TabIndex = 0
        Me.runBtn.Text = "Run"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(71, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(62, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'HelpBtn
        '
        Me.HelpBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HelpBtn.Location = New System.Drawing.Point(15, 128)
        Me.HelpBtn.Name = "HelpBtn"
        Me.HelpBtn.Size = New System.Drawing.Size(62, 23)
        Me.HelpBtn.TabIndex = 1
        Me.HelpBtn.Text = "Help"
        '
        'runListLayoutPanel
        '
        Me.runListLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.runListLayoutPanel.ColumnCount = 9
        Me.runListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.runListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.runListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.runListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.runListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.runListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.runListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.runListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.runListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.runListLayoutPanel.Location = New System.Drawing.Point(12, 46)
        Me.runListLayoutPanel.Margin = New System.Windows.Forms.Padding(1)
        Me.runListLayoutPanel.Name = "runListLayoutPanel"
        Me.runListLayoutPanel.RowCount = 1
        Me.runListLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 41.0!))
        Me.runListLayoutPanel.Size = New System.Drawing.Size(756, 38)
        Me.runListLayoutPanel.TabIndex = 1
        '
        'msgWarnLabel
        '
        Me.msgWarnLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.msgWarnLabel.AutoSize = True
        Me.msgWarnLabel.Location = New System.Drawing.Point(12, 94)
        Me.msgWarnLabel.Name = "msgWarnLabel"
        Me.msgWarnLabel.Size = New System.Drawing.Size(69, 13)
        Me.msgWarnLabel.TabIndex = 3
        Me.msgWarnLabel.Text = "geo error text"
        '
        'msgInstructLabel
        '
        Me.msgInstructLabel.AutoSize = True
        Me.msgInstructLabel.Location = New System.Drawing.Point(12, 15)
        Me.msgInstructLabel.Name = "msgInstructLabel"
        Me.msgInstructLabel.Size = New System.Drawing.Size(39, 13)
        Me.msgInstructLabel.TabIndex = 4
        Me.msgInstructLabel.Text = "Label1"
        '
        'RunDialog
        '
        Me.AcceptButton = Me.runBtn
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(783, 166)
        Me.Controls.Add(Me.msgInstructLabel)
        Me.Controls.Add(Me.HelpBtn)
        Me.Controls.Add(Me.msgWarnLabel)
        Me.Controls.Add(Me.runListLayoutPanel)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RunDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Run Simulations"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents runBtn As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents runListLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents msgWarnLabel As System.Windows.Forms.Label
    Friend WithEvents msgInstructLabel As System.Windows.Forms.Label
    Friend WithEvents HelpBtn As System.Windows.Forms.Button

End Class

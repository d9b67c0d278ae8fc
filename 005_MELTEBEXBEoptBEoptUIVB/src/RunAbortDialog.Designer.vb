<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RunAbortDialog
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
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.txtInstructions = New System.Windows.Forms.Label()
        Me.chkPurgeOutput = New System.Windows.Forms.CheckBox()
        Me.pbWhite = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWhite, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(166, 77)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(247, 77)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.ImageLocation = ""
        Me.PictureBox1.Location = New System.Drawing.Point(28, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(33, 36)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'txtInstructions
        '
        Me.txtInstructions.BackColor = System.Drawing.Color.White
        Me.txtInstructions.Location = New System.Drawing.Point(67, 12)
        Me.txtInstructions.Name = "txtInstructions"
        Me.txtInstructions.Size = New System.Drawing.Size(243, 36)
        Me.txtInstructions.TabIndex = 2
        Me.txtInstructions.Text = "Are you sure you wish to abort?"
        Me.txtInstructions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.txtInstructions.UseMnemonic = False
        '
        'chkPurgeOutput
        '
        Me.chkPurgeOutput.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkPurgeOutput.AutoSize = True
        Me.chkPurgeOutput.Location = New System.Drawing.Point(12, 81)
        Me.chkPurgeOutput.Name = "chkPurgeOutput"
        Me.chkPurgeOutput.Size = New System.Drawing.Size(132, 17)
        Me.chkPurgeOutput.TabIndex = 3
        Me.chkPurgeOutput.Text = "Clear output from case"
        Me.chkPurgeOutput.UseVisualStyleBackColor = False
        '
        'pbWhite
        '
        Me.pbWhite.BackColor = System.Drawing.Color.White
        Me.pbWhite.Location = New System.Drawing.Point(0, 0)
        Me.pbWhite.Name = "pbWhite"
        Me.pbWhite.Size = New System.Drawing.Size(339, 61)
        Me.pbWhite.TabIndex = 4
        Me.pbWhite.TabStop = False
        '
        'RunAbortDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(334, 112)
        Me.Controls.Add(Me.chkPurgeOutput)
        Me.Controls.Add(Me.txtInstructions)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.pbWhite)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RunAbortDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BEopt Simulations"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWhite, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtInstructions As System.Windows.Forms.Label
    Friend WithEvents chkPurgeOutput As System.Windows.Forms.CheckBox
    Friend WithEvents pbWhite As System.Windows.Forms.PictureBox
End Class

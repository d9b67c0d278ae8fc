<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Splash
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Splash))
        Me.chkDoNotAskAgain = New System.Windows.Forms.CheckBox()
        Me.btnContinue = New System.Windows.Forms.Button()
        Me.pnlUserChoices2 = New System.Windows.Forms.Panel()
        Me.rbAppTypeRetrofit = New System.Windows.Forms.RadioButton()
        Me.rbAppTypeNC = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblLoading = New System.Windows.Forms.Label()
        Me.btnChangelog = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.pnlUserChoices2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkDoNotAskAgain
        '
        Me.chkDoNotAskAgain.AutoSize = True
        Me.chkDoNotAskAgain.Location = New System.Drawing.Point(8, 265)
        Me.chkDoNotAskAgain.Name = "chkDoNotAskAgain"
        Me.chkDoNotAskAgain.Size = New System.Drawing.Size(107, 17)
        Me.chkDoNotAskAgain.TabIndex = 14
        Me.chkDoNotAskAgain.Text = "Do not ask again"
        Me.chkDoNotAskAgain.UseVisualStyleBackColor = True
        '
        'btnContinue
        '
        Me.btnContinue.Location = New System.Drawing.Point(371, 263)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(75, 23)
        Me.btnContinue.TabIndex = 9
        Me.btnContinue.Text = "OK"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'pnlUserChoices2
        '
        Me.pnlUserChoices2.Controls.Add(Me.rbAppTypeRetrofit)
        Me.pnlUserChoices2.Controls.Add(Me.rbAppTypeNC)
        Me.pnlUserChoices2.Controls.Add(Me.Label2)
        Me.pnlUserChoices2.Location = New System.Drawing.Point(29, 229)
        Me.pnlUserChoices2.Name = "pnlUserChoices2"
        Me.pnlUserChoices2.Size = New System.Drawing.Size(388, 21)
        Me.pnlUserChoices2.TabIndex = 12
        '
        'rbAppTypeRetrofit
        '
        Me.rbAppTypeRetrofit.AutoSize = True
        Me.rbAppTypeRetrofit.Location = New System.Drawing.Point(225, -1)
        Me.rbAppTypeRetrofit.Name = "rbAppTypeRetrofit"
        Me.rbAppTypeRetrofit.Size = New System.Drawing.Size(59, 17)
        Me.rbAppTypeRetrofit.TabIndex = 12
        Me.rbAppTypeRetrofit.TabStop = True
        Me.rbAppTypeRetrofit.Text = "Retrofit"
        Me.rbAppTypeRetrofit.UseVisualStyleBackColor = True
        '
        'rbAppTypeNC
        '
        Me.rbAppTypeNC.AutoSize = True
        Me.rbAppTypeNC.Location = New System.Drawing.Point(99, -1)
        Me.rbAppTypeNC.Name = "rbAppTypeNC"
        Me.rbAppTypeNC.Size = New System.Drawing.Size(109, 17)
        Me.rbAppTypeNC.TabIndex = 12
        Me.rbAppTypeNC.TabStop = True
        Me.rbAppTypeNC.Text = "New Construction"
        Me.rbAppTypeNC.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 1)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Application type:"
        '
        'lblLoading
        '
        Me.lblLoading.AutoEllipsis = True
        Me.lblLoading.ForeColor = System.Drawing.Color.Gray
        Me.lblLoading.Location = New System.Drawing.Point(15, 186)
        Me.lblLoading.Name = "lblLoading"
        Me.lblLoading.Size = New System.Drawing.Size(197, 29)
        Me.lblLoading.TabIndex = 13
        Me.lblLoading.Text = "Loading..."
        Me.lblLoading.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btnChangelog
        '
        Me.btnChangelog.Location = New System.Drawing.Point(272, 263)
        Me.btnChangelog.Name = "btnChangelog"
        Me.btnChangelog.Size = New System.Drawing.Size(93, 23)
        Me.btnChangelog.TabIndex = 10
        Me.btnChangelog.Text = "Release Notes"
        Me.btnChangelog.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = Global.MELTEBEX.BEopt.BEoptUIVB.My.Resources.Resources.MELTEBEX_BEopt_Logo_color
        Me.PictureBox1.Location = New System.Drawing.Point(16, 10)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(422, 200)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.White
        Me.PictureBox2.Image = Global.MELTEBEX.BEopt.BEoptUIVB.My.Resources.Resources.NRELicon
        Me.PictureBox2.Location = New System.Drawing.Point(288, 10)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(150, 36)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 15
        Me.PictureBox2.TabStop = False
        '
        'Splash
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(454, 290)
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.chkDoNotAskAgain)
        Me.Controls.Add(Me.lblLoading)
        Me.Controls.Add(Me.pnlUserChoices2)
        Me.Controls.Add(Me.btnChangelog)
        Me.Controls.Add(Me.btnContinue)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Splash"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BEopt"
        Me.TopMost = True
        Me.pnlUserChoices2.ResumeLayout(False)
        Me.pnlUserChoices2.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkDoNotAskAgain As CheckBox
    Friend WithEvents btnContinue As Button
    Friend WithEvents pnlUserChoices2 As Panel
    Friend WithEvents rbAppTypeRetrofit As RadioButton
    Friend WithEvents rbAppTypeNC As RadioButton
    Friend WithEvents Label2 As Label
    Friend WithEvents lblLoading As Label
    Friend WithEvents btnChangelog As Button
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
End Class

Imports MELTEBEX.BEopt.BEoptCommon

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpaceRadioBtn
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Button = New System.Windows.Forms.Button
        Me.SpaceDesc = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Button
        '
        Me.Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button.Location = New System.Drawing.Point(7, 4)
        Me.Button.Name = "Button"
        Me.Button.Size = New System.Drawing.Size(18, 18)
        Me.Button.TabIndex = 0
        Me.Button.UseVisualStyleBackColor = True
        '
        'SpaceDesc
        '
        Me.SpaceDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpaceDesc.BackColor = System.Drawing.SystemColors.Control
        Me.SpaceDesc.FlatAppearance.BorderSize = 0
        Me.SpaceDesc.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control
        Me.SpaceDesc.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
        Me.SpaceDesc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SpaceDesc.Location = New System.Drawing.Point(27, 1)
        Me.SpaceDesc.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.SpaceDesc.Name = "SpaceDesc"
        Me.SpaceDesc.Size = New System.Drawing.Size(98, 24)
        Me.SpaceDesc.TabIndex = 1
        Me.SpaceDesc.Text = "some text"
        Me.SpaceDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SpaceDesc.UseCompatibleTextRendering = True
        Me.SpaceDesc.UseMnemonic = False
        Me.SpaceDesc.UseVisualStyleBackColor = False
        '
        'SpaceRadioBtn
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.SpaceDesc)
        Me.Controls.Add(Me.Button)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "SpaceRadioBtn"
        Me.Size = New System.Drawing.Size(125, 26)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button As System.Windows.Forms.Button
    Friend WithEvents SpaceDesc As System.Windows.Forms.Button

End Class

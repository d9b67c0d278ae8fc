Partial Class Drawing
    Inherits System.Windows.Forms.Panel

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.SuspendLayout()
        Me.ResumeLayout(False)
    End Sub

End Class

Option Strict On

Partial Public Class CaseTabControl
    Inherits MELTEBEX.BEopt.UICS.DraggableTabControl

    Friend WithEvents ImlstMode As System.Windows.Forms.ImageList
    Private components As System.ComponentModel.IContainer

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CaseTabControl))
        Me.ImlstMode = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'imlstMode
        '
        Me.ImlstMode.ImageStream = CType(resources.GetObject("imlstMode.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImlstMode.TransparentColor = System.Drawing.Color.Transparent
        Me.ImlstMode.Images.SetKeyName(0, "input_opt")
        Me.ImlstMode.Images.SetKeyName(1, "input_parametrics")
        Me.ImlstMode.Images.SetKeyName(2, "input_simulations")
        Me.ImlstMode.Images.SetKeyName(3, "output_opt")
        Me.ImlstMode.Images.SetKeyName(4, "output_parametrics")
        Me.ImlstMode.Images.SetKeyName(5, "output_simulations")
        '
        'CaseTabControl
        '
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

Partial Class CaseTabPage
    Inherits System.Windows.Forms.TabPage

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing And components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private WithEvents CtxMnuDesignOptions As System.Windows.Forms.ContextMenuStrip
    Private WithEvents TsmNewDesign As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents TsmRename As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents TsmDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents TsmDeleteOthers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TsmHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents ImlstHasOutput As System.Windows.Forms.ImageList
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CaseTabPage))
        Me.CtxMnuDesignOptions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmNewDesign = New System.Windows.Forms.ToolStripMenuItem
        Me.TsmRename = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.TsmDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.TsmDeleteOthers = New System.Windows.Forms.ToolStripMenuItem
        Me.TsmHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.ImlstHasOutput = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.CtxMnuDesignOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctxMnuDesignOptions
        '
        Me.CtxMnuDesignOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmNewDesign, Me.TsmRename, Me.ToolStripSeparator1, Me.TsmDelete, Me.TsmDeleteOthers, Me.ToolStripSeparator2, Me.TsmHelp})
        Me.CtxMnuDesignOptions.Name = "ctxMnuDesignOptions"
        Me.CtxMnuDesignOptions.Size = New System.Drawing.Size(165, 126)
        '
        'tsmNewDesign
        '
        Me.TsmNewDesign.Name = "tsmNewDesign"
        Me.TsmNewDesign.Size = New System.Drawing.Size(164, 22)
        Me.TsmNewDesign.Text = "&New Design"
        '
        'tsmRename
        '
        Me.TsmRename.Name = "tsmRename"
        Me.TsmRename.Size = New System.Drawing.Size(164, 22)
        Me.TsmRename.Text = "&Rename..."
        '
        'toolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "toolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(161, 6)
        '
        'tsmDelete
        '
        Me.TsmDelete.Enabled = False
        Me.TsmDelete.Name = "tsmDelete"
        Me.TsmDelete.Size = New System.Drawing.Size(164, 22)
        Me.TsmDelete.Text = "&Delete..."
        '
        'tsmDeleteOthers
        '
        Me.TsmDeleteOthers.Enabled = False
        Me.TsmDeleteOthers.Name = "tsmDeleteOthers"
        Me.TsmDeleteOthers.Size = New System.Drawing.Size(164, 22)
        Me.TsmDeleteOthers.Text = "Delete &Others..."
        '
        'tsmHelp
        '
        Me.TsmHelp.Name = "tsmHelp"
        Me.TsmHelp.Size = New System.Drawing.Size(164, 22)
        Me.TsmHelp.Text = "&Help"
        '
        'imlstHasOutput
        '
        Me.ImlstHasOutput.ImageStream = CType(resources.GetObject("imlstHasOutput.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImlstHasOutput.TransparentColor = System.Drawing.Color.Transparent
        Me.ImlstHasOutput.Images.SetKeyName(0, "noOutput")
        Me.ImlstHasOutput.Images.SetKeyName(1, "hasOutput")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(161, 6)
        '
        'CaseTabPage
        '
        Me.Size = New System.Drawing.Size(492, 314)
        Me.CtxMnuDesignOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class

Partial Class GeometryControl
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GeometryControl))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.SpacesPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblSpaces = New System.Windows.Forms.Label()
        Me.LevelInfoPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.roofStructureLbl = New System.Windows.Forms.Label()
        Me.roofPitchLbl = New System.Windows.Forms.Label()
        Me.roofTypeLbl = New System.Windows.Forms.Label()
        Me.wallHeightTxtBox = New System.Windows.Forms.TextBox()
        Me.roofTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.roofPitchComboBox = New System.Windows.Forms.ComboBox()
        Me.crawlspaceHtLbl = New System.Windows.Forms.Label()
        Me.basementHeightTxtBox = New System.Windows.Forms.TextBox()
        Me.basementHtLbl = New System.Windows.Forms.Label()
        Me.foundationAGHeightTxtBox = New System.Windows.Forms.TextBox()
        Me.foundationAGHtLbl = New System.Windows.Forms.Label()
        Me.foundationAGHtUnitsLbl = New System.Windows.Forms.Label()
        Me.crawlspaceHeightTxtBox = New System.Windows.Forms.TextBox()
        Me.wallHeightUnitsLbl = New System.Windows.Forms.Label()
        Me.crawlspaceHtUnitsLbl = New System.Windows.Forms.Label()
        Me.basementHtUnitsLbl = New System.Windows.Forms.Label()
        Me.wallHeightLbl = New System.Windows.Forms.Label()
        Me.roofStructureComboBox = New System.Windows.Forms.ComboBox()
        Me.pierbeamHtUnitsLbl = New System.Windows.Forms.Label()
        Me.pierbeamHtLbl = New System.Windows.Forms.Label()
        Me.pierbeamHeightTxtBox = New System.Windows.Forms.TextBox()
        Me.lbl_DrawScale = New System.Windows.Forms.Label()
        Me.lbl_DrawFront = New System.Windows.Forms.Label()
        Me.LevelsPanel = New System.Windows.Forms.Panel()
        Me.RoofLvlBtn = New System.Windows.Forms.RadioButton()
        Me.FourthLvlBtn = New System.Windows.Forms.RadioButton()
        Me.ThirdLvlBtn = New System.Windows.Forms.RadioButton()
        Me.SecondLvlBtn = New System.Windows.Forms.RadioButton()
        Me.FirstLvlBtn = New System.Windows.Forms.RadioButton()
        Me.FoundationLvlBtn = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DataPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.txt_AgeOfHome = New System.Windows.Forms.TextBox()
        Me.cmb_NumBaths = New System.Windows.Forms.ComboBox()
        Me.cmb_NumBeds = New System.Windows.Forms.ComboBox()
        Me.lbl_AgeOfHome = New System.Windows.Forms.Label()
        Me.lbl_AgeOfHome2 = New System.Windows.Forms.Label()
        Me.lbl_FFA = New System.Windows.Forms.Label()
        Me.txt_FFA = New System.Windows.Forms.TextBox()
        Me.cmb_NumOccupants = New System.Windows.Forms.ComboBox()
        Me.lbl_FFA2 = New System.Windows.Forms.Label()
        Me.lbl_NumBeds = New System.Windows.Forms.Label()
        Me.lbl_NumBaths = New System.Windows.Forms.Label()
        Me.lbl_NumOccupants = New System.Windows.Forms.Label()
        Me.GeomErrorsTxtBox = New System.Windows.Forms.TextBox()
        Me.btn_RenderLeft = New System.Windows.Forms.Button()
        Me.btn_RenderBack = New System.Windows.Forms.Button()
        Me.btn_RenderRight = New System.Windows.Forms.Button()
        Me.btn_RenderFront = New System.Windows.Forms.Button()
        Me.DrawingButtonGroup = New System.Windows.Forms.GroupBox()
        Me.RedoButton = New System.Windows.Forms.Button()
        Me.ZoomMinusButton = New System.Windows.Forms.Button()
        Me.ZoomPlusButton = New System.Windows.Forms.Button()
        Me.UndoButton = New System.Windows.Forms.Button()
        Me.mnu_Render = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ZoomInToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZoomOutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowGroundPlaneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowNorthArrowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HideNeighborsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DebugToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowRoofToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowSplitSurfacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Draw = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearBuildingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowOutlineBelowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowOutlineAboveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DrawHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.dwgToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.clSelected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.clUnit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clBeds = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.clBaths = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.clFFA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clRemove = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.PlanViewFrame = New DrawingFrame()
        Me.PlanView = New Drawing()
        Me.SpacesPanel.SuspendLayout()
        Me.LevelInfoPanel.SuspendLayout()
        Me.LevelsPanel.SuspendLayout()
        Me.DataPanel.SuspendLayout()
        Me.DrawingButtonGroup.SuspendLayout()
        Me.mnu_Render.SuspendLayout()
        Me.mnu_Draw.SuspendLayout()
        Me.PlanViewFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        'SpacesPanel
        '
        Me.SpacesPanel.Controls.Add(Me.lblSpaces)
        Me.SpacesPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.SpacesPanel.Location = New System.Drawing.Point(12, 39)
        Me.SpacesPanel.Name = "SpacesPanel"
        Me.SpacesPanel.Size = New System.Drawing.Size(237, 280)
        Me.SpacesPanel.TabIndex = 23
        '
        'lblSpaces
        '
        Me.lblSpaces.AutoSize = True
        Me.lblSpaces.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblSpaces.Location = New System.Drawing.Point(0, 0)
        Me.lblSpaces.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.lblSpaces.Name = "lblSpaces"
        Me.lblSpaces.Size = New System.Drawing.Size(43, 13)
        Me.lblSpaces.TabIndex = 32
        Me.lblSpaces.Text = "Spaces"
        '
        'LevelInfoPanel
        '
        Me.LevelInfoPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.LevelInfoPanel.BackColor = System.Drawing.Color.White
        Me.LevelInfoPanel.ColumnCount = 3
        Me.LevelInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LevelInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LevelInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LevelInfoPanel.Controls.Add(Me.roofStructureLbl, 0, 5)
        Me.LevelInfoPanel.Controls.Add(Me.roofPitchLbl, 0, 2)
        Me.LevelInfoPanel.Controls.Add(Me.roofTypeLbl, 0, 1)
        Me.LevelInfoPanel.Controls.Add(Me.wallHeightTxtBox, 1, 0)
        Me.LevelInfoPanel.Controls.Add(Me.roofTypeComboBox, 1, 1)
        Me.LevelInfoPanel.Controls.Add(Me.roofPitchComboBox, 1, 2)
        Me.LevelInfoPanel.Controls.Add(Me.crawlspaceHtLbl, 0, 3)
        Me.LevelInfoPanel.Controls.Add(Me.basementHeightTxtBox, 1, 4)
        Me.LevelInfoPanel.Controls.Add(Me.basementHtLbl, 0, 4)
        Me.LevelInfoPanel.Controls.Add(Me.crawlspaceHeightTxtBox, 1, 3)
        Me.LevelInfoPanel.Controls.Add(Me.wallHeightUnitsLbl, 2, 0)
        Me.LevelInfoPanel.Controls.Add(Me.crawlspaceHtUnitsLbl, 2, 3)
        Me.LevelInfoPanel.Controls.Add(Me.basementHtUnitsLbl, 2, 4)
        Me.LevelInfoPanel.Controls.Add(Me.wallHeightLbl, 0, 0)
        Me.LevelInfoPanel.Controls.Add(Me.roofStructureComboBox, 1, 5)
        Me.LevelInfoPanel.Controls.Add(Me.pierbeamHtUnitsLbl, 2, 6)
        Me.LevelInfoPanel.Controls.Add(Me.pierbeamHtLbl, 0, 6)
        Me.LevelInfoPanel.Controls.Add(Me.pierbeamHeightTxtBox, 1, 6)
        Me.LevelInfoPanel.Controls.Add(Me.foundationAGHeightTxtBox, 1, 5)
        Me.LevelInfoPanel.Controls.Add(Me.foundationAGHtLbl, 0, 5)
        Me.LevelInfoPanel.Controls.Add(Me.foundationAGHtUnitsLbl, 2, 5)
        Me.LevelInfoPanel.Location = New System.Drawing.Point(291, 207)
        Me.LevelInfoPanel.Name = "LevelInfoPanel"
        Me.LevelInfoPanel.RowCount = 7
        Me.LevelInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LevelInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LevelInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LevelInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LevelInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LevelInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LevelInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LevelInfoPanel.Size = New System.Drawing.Size(262, 182)
        Me.LevelInfoPanel.TabIndex = 25
        '
        'roofStructureLbl
        '
        Me.roofStructureLbl.AutoSize = True
        Me.roofStructureLbl.Location = New System.Drawing.Point(3, 132)
        Me.roofStructureLbl.Name = "roofStructureLbl"
        Me.roofStructureLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.roofStructureLbl.Size = New System.Drawing.Size(76, 18)
        Me.roofStructureLbl.TabIndex = 18
        Me.roofStructureLbl.Text = "Roof Structure"
        '
        'roofPitchLbl
        '
        Me.roofPitchLbl.AutoSize = True
        Me.roofPitchLbl.Location = New System.Drawing.Point(3, 53)
        Me.roofPitchLbl.Name = "roofPitchLbl"
        Me.roofPitchLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.roofPitchLbl.Size = New System.Drawing.Size(57, 18)
        Me.roofPitchLbl.TabIndex = 4
        Me.roofPitchLbl.Text = "Roof Pitch"
        '
        'roofTypeLbl
        '
        Me.roofTypeLbl.AutoSize = True
        Me.roofTypeLbl.Location = New System.Drawing.Point(3, 26)
        Me.roofTypeLbl.Name = "roofTypeLbl"
        Me.roofTypeLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.roofTypeLbl.Size = New System.Drawing.Size(57, 18)
        Me.roofTypeLbl.TabIndex = 2
        Me.roofTypeLbl.Text = "Roof Type"
        '
        'wallHeightTxtBox
        '
        Me.wallHeightTxtBox.Location = New System.Drawing.Point(113, 3)
        Me.wallHeightTxtBox.Name = "wallHeightTxtBox"
        Me.wallHeightTxtBox.Size = New System.Drawing.Size(98, 20)
        Me.wallHeightTxtBox.TabIndex = 1
        Me.wallHeightTxtBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'roofTypeComboBox
        '
        Me.roofTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.roofTypeComboBox.FormattingEnabled = True
        Me.roofTypeComboBox.Location = New System.Drawing.Point(113, 29)
        Me.roofTypeComboBox.Name = "roofTypeComboBox"
        Me.roofTypeComboBox.Size = New System.Drawing.Size(98, 21)
        Me.roofTypeComboBox.TabIndex = 5
        '
        'roofPitchComboBox
        '
        Me.roofPitchComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.roofPitchComboBox.FormattingEnabled = True
        Me.roofPitchComboBox.Location = New System.Drawing.Point(113, 56)
        Me.roofPitchComboBox.Name = "roofPitchComboBox"
        Me.roofPitchComboBox.Size = New System.Drawing.Size(98, 21)
        Me.roofPitchComboBox.TabIndex = 6
        '
        'crawlspaceHtLbl
        '
        Me.crawlspaceHtLbl.AutoSize = True
        Me.crawlspaceHtLbl.Location = New System.Drawing.Point(3, 80)
        Me.crawlspaceHtLbl.Name = "crawlspaceHtLbl"
        Me.crawlspaceHtLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.crawlspaceHtLbl.Size = New System.Drawing.Size(96, 18)
        Me.crawlspaceHtLbl.TabIndex = 7
        Me.crawlspaceHtLbl.Text = "Crawlspace Height"
        '
        'basementHeightTxtBox
        '
        Me.basementHeightTxtBox.Location = New System.Drawing.Point(113, 109)
        Me.basementHeightTxtBox.Name = "basementHeightTxtBox"
        Me.basementHeightTxtBox.Size = New System.Drawing.Size(98, 20)
        Me.basementHeightTxtBox.TabIndex = 10
        Me.basementHeightTxtBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'basementHtLbl
        '
        Me.basementHtLbl.AutoSize = True
        Me.basementHtLbl.Location = New System.Drawing.Point(3, 106)
        Me.basementHtLbl.Name = "basementHtLbl"
        Me.basementHtLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.basementHtLbl.Size = New System.Drawing.Size(88, 18)
        Me.basementHtLbl.TabIndex = 9
        Me.basementHtLbl.Text = "Basement Height"
        '
        'crawlspaceHeightTxtBox
        '
        Me.crawlspaceHeightTxtBox.Location = New System.Drawing.Point(113, 83)
        Me.crawlspaceHeightTxtBox.Name = "crawlspaceHeightTxtBox"
        Me.crawlspaceHeightTxtBox.Size = New System.Drawing.Size(98, 20)
        Me.crawlspaceHeightTxtBox.TabIndex = 11
        Me.crawlspaceHeightTxtBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'wallHeightUnitsLbl
        '
        Me.wallHeightUnitsLbl.AutoSize = True
        Me.wallHeightUnitsLbl.Location = New System.Drawing.Point(223, 0)
        Me.wallHeightUnitsLbl.Name = "wallHeightUnitsLbl"
        Me.wallHeightUnitsLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.wallHeightUnitsLbl.Size = New System.Drawing.Size(13, 18)
        Me.wallHeightUnitsLbl.TabIndex = 12
        Me.wallHeightUnitsLbl.Text = "ft"
        '
        'crawlspaceHtUnitsLbl
        '
        Me.crawlspaceHtUnitsLbl.AutoSize = True
        Me.crawlspaceHtUnitsLbl.Location = New System.Drawing.Point(223, 80)
        Me.crawlspaceHtUnitsLbl.Name = "crawlspaceHtUnitsLbl"
        Me.crawlspaceHtUnitsLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.crawlspaceHtUnitsLbl.Size = New System.Drawing.Size(13, 18)
        Me.crawlspaceHtUnitsLbl.TabIndex = 13
        Me.crawlspaceHtUnitsLbl.Text = "ft"
        '
        'basementHtUnitsLbl
        '
        Me.basementHtUnitsLbl.AutoSize = True
        Me.basementHtUnitsLbl.Location = New System.Drawing.Point(223, 106)
        Me.basementHtUnitsLbl.Name = "basementHtUnitsLbl"
        Me.basementHtUnitsLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.basementHtUnitsLbl.Size = New System.Drawing.Size(13, 18)
        Me.basementHtUnitsLbl.TabIndex = 14
        Me.basementHtUnitsLbl.Text = "ft"
        '
        'foundationAGHeightTxtBox
        '
        Me.foundationAGHeightTxtBox.Location = New System.Drawing.Point(113, 109)
        Me.foundationAGHeightTxtBox.Name = "foundationAGHeightTxtBox"
        Me.foundationAGHeightTxtBox.Size = New System.Drawing.Size(98, 20)
        Me.foundationAGHeightTxtBox.TabIndex = 10
        Me.foundationAGHeightTxtBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'foundationAGHtLbl
        '
        Me.foundationAGHtLbl.AutoSize = True
        Me.foundationAGHtLbl.Location = New System.Drawing.Point(3, 106)
        Me.foundationAGHtLbl.Name = "foundationAGHtLbl"
        Me.foundationAGHtLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.foundationAGHtLbl.Size = New System.Drawing.Size(88, 18)
        Me.foundationAGHtLbl.TabIndex = 9
        Me.foundationAGHtLbl.Text = "Above-Grade Height"
        '
        'foundationAGHtUnitsLbl
        '
        Me.foundationAGHtUnitsLbl.AutoSize = True
        Me.foundationAGHtUnitsLbl.Location = New System.Drawing.Point(223, 106)
        Me.foundationAGHtUnitsLbl.Name = "foundationAGHtUnitsLbl"
        Me.foundationAGHtUnitsLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.foundationAGHtUnitsLbl.Size = New System.Drawing.Size(13, 18)
        Me.foundationAGHtUnitsLbl.TabIndex = 14
        Me.foundationAGHtUnitsLbl.Text = "ft"
        '
        'wallHeightLbl
        '
        Me.wallHeightLbl.AutoSize = True
        Me.wallHeightLbl.Location = New System.Drawing.Point(3, 0)
        Me.wallHeightLbl.Name = "wallHeightLbl"
        Me.wallHeightLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.wallHeightLbl.Size = New System.Drawing.Size(62, 18)
        Me.wallHeightLbl.TabIndex = 0
        Me.wallHeightLbl.Text = "Wall Height"
        '
        'roofStructureComboBox
        '
        Me.roofStructureComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.roofStructureComboBox.FormattingEnabled = True
        Me.roofStructureComboBox.Location = New System.Drawing.Point(113, 135)
        Me.roofStructureComboBox.Name = "roofStructureComboBox"
        Me.roofStructureComboBox.Size = New System.Drawing.Size(98, 21)
        Me.roofStructureComboBox.TabIndex = 17
        Me.dwgToolTip.SetToolTip(Me.roofStructureComboBox, "Cantilever bottom cord sits on top of wall. Rafter sits on top of wall.")
        '
        'pierbeamHtUnitsLbl
        '
        Me.pierbeamHtUnitsLbl.AutoSize = True
        Me.pierbeamHtUnitsLbl.BackColor = System.Drawing.Color.White
        Me.pierbeamHtUnitsLbl.Location = New System.Drawing.Point(223, 159)
        Me.pierbeamHtUnitsLbl.Name = "pierbeamHtUnitsLbl"
        Me.pierbeamHtUnitsLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.pierbeamHtUnitsLbl.Size = New System.Drawing.Size(13, 18)
        Me.pierbeamHtUnitsLbl.TabIndex = 13
        Me.pierbeamHtUnitsLbl.Text = "ft"
        '
        'pierbeamHtLbl
        '
        Me.pierbeamHtLbl.AutoSize = True
        Me.pierbeamHtLbl.BackColor = System.Drawing.Color.White
        Me.pierbeamHtLbl.Location = New System.Drawing.Point(3, 159)
        Me.pierbeamHtLbl.Name = "pierbeamHtLbl"
        Me.pierbeamHtLbl.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.pierbeamHtLbl.Size = New System.Drawing.Size(98, 18)
        Me.pierbeamHtLbl.TabIndex = 7
        Me.pierbeamHtLbl.Text = "Pier & Beam Height"
        Me.pierbeamHtLbl.UseMnemonic = False
        '
        'pierbeamHeightTxtBox
        '
        Me.pierbeamHeightTxtBox.BackColor = System.Drawing.Color.White
        Me.pierbeamHeightTxtBox.Location = New System.Drawing.Point(113, 162)
        Me.pierbeamHeightTxtBox.Name = "pierbeamHeightTxtBox"
        Me.pierbeamHeightTxtBox.Size = New System.Drawing.Size(98, 20)
        Me.pierbeamHeightTxtBox.TabIndex = 11
        Me.pierbeamHeightTxtBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_DrawScale
        '
        Me.lbl_DrawScale.AutoSize = True
        Me.lbl_DrawScale.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lbl_DrawScale.Location = New System.Drawing.Point(380, 436)
        Me.lbl_DrawScale.Name = "lbl_DrawScale"
        Me.lbl_DrawScale.Size = New System.Drawing.Size(34, 13)
        Me.lbl_DrawScale.TabIndex = 43
        Me.lbl_DrawScale.Text = "Scale"
        '
        'lbl_DrawFront
        '
        Me.lbl_DrawFront.AutoSize = True
        Me.lbl_DrawFront.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lbl_DrawFront.Location = New System.Drawing.Point(370, 456)
        Me.lbl_DrawFront.Name = "lbl_DrawFront"
        Me.lbl_DrawFront.Size = New System.Drawing.Size(31, 13)
        Me.lbl_DrawFront.TabIndex = 42
        Me.lbl_DrawFront.Text = "Front"
        '
        'LevelsPanel
        '
        Me.LevelsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.LevelsPanel.Controls.Add(Me.RoofLvlBtn)
        Me.LevelsPanel.Controls.Add(Me.FourthLvlBtn)
        Me.LevelsPanel.Controls.Add(Me.ThirdLvlBtn)
        Me.LevelsPanel.Controls.Add(Me.SecondLvlBtn)
        Me.LevelsPanel.Controls.Add(Me.FirstLvlBtn)
        Me.LevelsPanel.Controls.Add(Me.FoundationLvlBtn)
        Me.LevelsPanel.Controls.Add(Me.Label1)
        Me.LevelsPanel.Location = New System.Drawing.Point(56, 2)
        Me.LevelsPanel.Name = "LevelsPanel"
        Me.LevelsPanel.Size = New System.Drawing.Size(426, 31)
        Me.LevelsPanel.TabIndex = 45
        '
        'RoofLvlBtn
        '
        Me.RoofLvlBtn.Appearance = System.Windows.Forms.Appearance.Button
        Me.RoofLvlBtn.AutoSize = True
        Me.RoofLvlBtn.Location = New System.Drawing.Point(373, 3)
        Me.RoofLvlBtn.Name = "RoofLvlBtn"
        Me.RoofLvlBtn.Size = New System.Drawing.Size(40, 23)
        Me.RoofLvlBtn.TabIndex = 21
        Me.RoofLvlBtn.TabStop = True
        Me.RoofLvlBtn.Text = "Roof"
        Me.RoofLvlBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.dwgToolTip.SetToolTip(Me.RoofLvlBtn, "Roof")
        Me.RoofLvlBtn.UseVisualStyleBackColor = True
        Me.RoofLvlBtn.Visible = False
        '
        'FourthLvlBtn
        '
        Me.FourthLvlBtn.Appearance = System.Windows.Forms.Appearance.Button
        Me.FourthLvlBtn.AutoSize = True
        Me.FourthLvlBtn.Location = New System.Drawing.Point(235, 3)
        Me.FourthLvlBtn.MinimumSize = New System.Drawing.Size(40, 0)
        Me.FourthLvlBtn.Name = "FourthLvlBtn"
        Me.FourthLvlBtn.Size = New System.Drawing.Size(40, 23)
        Me.FourthLvlBtn.TabIndex = 20
        Me.FourthLvlBtn.TabStop = True
        Me.FourthLvlBtn.Text = "4th"
        Me.FourthLvlBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.dwgToolTip.SetToolTip(Me.FourthLvlBtn, "Fourth level")
        Me.FourthLvlBtn.UseVisualStyleBackColor = True
        '
        'ThirdLvlBtn
        '
        Me.ThirdLvlBtn.Appearance = System.Windows.Forms.Appearance.Button
        Me.ThirdLvlBtn.AutoSize = True
        Me.ThirdLvlBtn.Location = New System.Drawing.Point(189, 3)
        Me.ThirdLvlBtn.MinimumSize = New System.Drawing.Size(40, 0)
        Me.ThirdLvlBtn.Name = "ThirdLvlBtn"
        Me.ThirdLvlBtn.Size = New System.Drawing.Size(40, 23)
        Me.ThirdLvlBtn.TabIndex = 19
        Me.ThirdLvlBtn.TabStop = True
        Me.ThirdLvlBtn.Text = "3rd"
        Me.ThirdLvlBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.dwgToolTip.SetToolTip(Me.ThirdLvlBtn, "Third level")
        Me.ThirdLvlBtn.UseVisualStyleBackColor = True
        '
        'SecondLvlBtn
        '
        Me.SecondLvlBtn.Appearance = System.Windows.Forms.Appearance.Button
        Me.SecondLvlBtn.AutoSize = True
        Me.SecondLvlBtn.Location = New System.Drawing.Point(143, 3)
        Me.SecondLvlBtn.MinimumSize = New System.Drawing.Size(40, 0)
        Me.SecondLvlBtn.Name = "SecondLvlBtn"
        Me.SecondLvlBtn.Size = New System.Drawing.Size(40, 23)
        Me.SecondLvlBtn.TabIndex = 18
        Me.SecondLvlBtn.TabStop = True
        Me.SecondLvlBtn.Text = "2nd"
        Me.SecondLvlBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.dwgToolTip.SetToolTip(Me.SecondLvlBtn, "Second level")
        Me.SecondLvlBtn.UseVisualStyleBackColor = True
        '
        'FirstLvlBtn
        '
        Me.FirstLvlBtn.Appearance = System.Windows.Forms.Appearance.Button
        Me.FirstLvlBtn.AutoSize = True
        Me.FirstLvlBtn.Location = New System.Drawing.Point(97, 3)
        Me.FirstLvlBtn.MinimumSize = New System.Drawing.Size(40, 0)
        Me.FirstLvlBtn.Name = "FirstLvlBtn"
        Me.FirstLvlBtn.Size = New System.Drawing.Size(40, 23)
        Me.FirstLvlBtn.TabIndex = 17
        Me.FirstLvlBtn.TabStop = True
        Me.FirstLvlBtn.Text = "1st"
        Me.FirstLvlBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.dwgToolTip.SetToolTip(Me.FirstLvlBtn, "First level")
        Me.FirstLvlBtn.UseVisualStyleBackColor = True
        '
        'FoundationLvlBtn
        '
        Me.FoundationLvlBtn.Appearance = System.Windows.Forms.Appearance.Button
        Me.FoundationLvlBtn.AutoSize = True
        Me.FoundationLvlBtn.Location = New System.Drawing.Point(51, 3)
        Me.FoundationLvlBtn.MinimumSize = New System.Drawing.Size(40, 0)
        Me.FoundationLvlBtn.Name = "FoundationLvlBtn"
        Me.FoundationLvlBtn.Size = New System.Drawing.Size(40, 23)
        Me.FoundationLvlBtn.TabIndex = 16
        Me.FoundationLvlBtn.TabStop = True
        Me.FoundationLvlBtn.Text = "Fnd"
        Me.FoundationLvlBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.dwgToolTip.SetToolTip(Me.FoundationLvlBtn, "Foundation Level")
        Me.FoundationLvlBtn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.Label1.Location = New System.Drawing.Point(7, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Levels"
        '
        'DataPanel
        '
        Me.DataPanel.AutoSize = True
        Me.DataPanel.ColumnCount = 3
        Me.DataPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.DataPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.DataPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.DataPanel.Controls.Add(Me.lbl_FFA, 0, 0)
        Me.DataPanel.Controls.Add(Me.txt_FFA, 1, 0)
        Me.DataPanel.Controls.Add(Me.lbl_FFA2, 2, 0)
        Me.DataPanel.Controls.Add(Me.lbl_NumBeds, 0, 1)
        Me.DataPanel.Controls.Add(Me.cmb_NumBeds, 1, 1)
        Me.DataPanel.Controls.Add(Me.lbl_NumBaths, 0, 2)
        Me.DataPanel.Controls.Add(Me.cmb_NumBaths, 1, 2)
        Me.DataPanel.Controls.Add(Me.lbl_NumOccupants, 0, 3)
        Me.DataPanel.Controls.Add(Me.cmb_NumOccupants, 1, 3)
        Me.DataPanel.Controls.Add(Me.lbl_AgeOfHome, 0, 4)
        Me.DataPanel.Controls.Add(Me.txt_AgeOfHome, 1, 4)
        Me.DataPanel.Controls.Add(Me.lbl_AgeOfHome2, 2, 4)
        Me.DataPanel.SetColumnSpan(Me.cmb_NumOccupants, 2)
        Me.DataPanel.Location = New System.Drawing.Point(279, 499)
        Me.DataPanel.Name = "DataPanel"
        Me.DataPanel.RowCount = 4
        Me.DataPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.DataPanel.Size = New System.Drawing.Size(135, 29)
        Me.DataPanel.TabIndex = 46
        '
        'lbl_FFA
        '
        Me.lbl_FFA.AutoSize = True
        Me.lbl_FFA.Location = New System.Drawing.Point(0, 0)
        Me.lbl_FFA.Margin = New System.Windows.Forms.Padding(0)
        Me.lbl_FFA.Name = "lbl_FFA"
        Me.lbl_FFA.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lbl_FFA.Size = New System.Drawing.Size(67, 19)
        Me.lbl_FFA.TabIndex = 7
        Me.lbl_FFA.Text = "Total Finished"
        '
        'txt_FFA
        '
        Me.txt_FFA.Location = New System.Drawing.Point(70, 3)
        Me.txt_FFA.Name = "txt_FFA"
        Me.txt_FFA.Size = New System.Drawing.Size(40, 20)
        Me.txt_FFA.TabIndex = 9
        Me.txt_FFA.Text = ""
        Me.txt_FFA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txt_FFA.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txt_FFA.ReadOnly = True
        Me.dwgToolTip.SetToolTip(Me.txt_FFA, "Finished Floor Area")
        '
        'lbl_FFA2
        '
        Me.lbl_FFA2.AutoSize = True
        Me.lbl_FFA2.Location = New System.Drawing.Point(0, 0)
        Me.lbl_FFA2.Margin = New System.Windows.Forms.Padding(0)
        Me.lbl_FFA2.Name = "lbl_FFA2"
        Me.lbl_FFA2.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lbl_FFA2.Size = New System.Drawing.Size(67, 19)
        Me.lbl_FFA2.TabIndex = 7
        Me.lbl_FFA2.Text = "sqft"
        '
        'cmb_NumBeds
        '
        Me.cmb_NumBeds.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_NumBeds.FormattingEnabled = True
        Me.cmb_NumBeds.Location = New System.Drawing.Point(113, 135)
        Me.cmb_NumBeds.Name = "cmb_NumBeds"
        Me.cmb_NumBeds.Size = New System.Drawing.Size(40, 21)
        Me.cmb_NumBeds.TabIndex = 17
        Me.cmb_NumBeds.Items.Add(1)
        Me.cmb_NumBeds.Items.Add(2)
        Me.cmb_NumBeds.Items.Add(3)
        Me.cmb_NumBeds.Items.Add(4)
        Me.cmb_NumBeds.Items.Add(5)
        Me.cmb_NumBeds.Items.Add(6)
        Me.cmb_NumBeds.Items.Add(7)
        Me.cmb_NumBeds.Items.Add(8)
        Me.cmb_NumBeds.Items.Add(9)
        Me.cmb_NumBeds.Items.Add(10)
        Me.dwgToolTip.SetToolTip(Me.cmb_NumBeds, "Number of bedrooms")
        '
        'lbl_NumBeds
        '
        Me.lbl_NumBeds.AutoSize = True
        Me.lbl_NumBeds.Location = New System.Drawing.Point(0, 0)
        Me.lbl_NumBeds.Margin = New System.Windows.Forms.Padding(0)
        Me.lbl_NumBeds.Name = "lbl_NumBeds"
        Me.lbl_NumBeds.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lbl_NumBeds.Size = New System.Drawing.Size(67, 19)
        Me.lbl_NumBeds.TabIndex = 7
        Me.lbl_NumBeds.Text = "Num Bedrooms"
        '
        'cmb_NumBaths
        '
        Me.cmb_NumBaths.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_NumBaths.FormattingEnabled = True
        Me.cmb_NumBaths.Location = New System.Drawing.Point(113, 135)
        Me.cmb_NumBaths.Name = "cmb_NumBaths"
        Me.cmb_NumBaths.Size = New System.Drawing.Size(40, 21)
        Me.cmb_NumBaths.TabIndex = 17
        Me.cmb_NumBaths.Items.Add(1)
        Me.cmb_NumBaths.Items.Add(2)
        Me.cmb_NumBaths.Items.Add(3)
        Me.cmb_NumBaths.Items.Add(4)
        Me.cmb_NumBaths.Items.Add(5)
        Me.cmb_NumBaths.Items.Add(6)
        Me.cmb_NumBaths.Items.Add(7)
        Me.cmb_NumBaths.Items.Add(8)
        Me.cmb_NumBaths.Items.Add(9)
        Me.cmb_NumBaths.Items.Add(10)
        Me.dwgToolTip.SetToolTip(Me.cmb_NumBaths, "Number of bathrooms")
        '
        'lbl_NumBaths
        '
        Me.lbl_NumBaths.AutoSize = True
        Me.lbl_NumBaths.Location = New System.Drawing.Point(0, 0)
        Me.lbl_NumBaths.Margin = New System.Windows.Forms.Padding(0)
        Me.lbl_NumBaths.Name = "lbl_NumBaths"
        Me.lbl_NumBaths.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lbl_NumBaths.Size = New System.Drawing.Size(67, 19)
        Me.lbl_NumBaths.TabIndex = 7
        Me.lbl_NumBaths.Text = "Num Bathrooms"
        '
        'cmb_NumOccupants
        '
        Me.cmb_NumOccupants.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_NumOccupants.FormattingEnabled = True
        Me.cmb_NumOccupants.Location = New System.Drawing.Point(113, 135)
        Me.cmb_NumOccupants.Name = "cmb_NumOccupants"
        Me.cmb_NumOccupants.Size = New System.Drawing.Size(60, 21)
        Me.cmb_NumOccupants.TabIndex = 17
        Me.cmb_NumOccupants.Items.Add("Default")
        Me.cmb_NumOccupants.Items.Add(1)
        Me.cmb_NumOccupants.Items.Add(2)
        Me.cmb_NumOccupants.Items.Add(3)
        Me.cmb_NumOccupants.Items.Add(4)
        Me.cmb_NumOccupants.Items.Add(5)
        Me.cmb_NumOccupants.Items.Add(6)
        Me.cmb_NumOccupants.Items.Add(7)
        Me.cmb_NumOccupants.Items.Add(8)
        Me.cmb_NumOccupants.Items.Add(9)
        Me.cmb_NumOccupants.Items.Add(10)
        Me.dwgToolTip.SetToolTip(Me.cmb_NumOccupants, "Number of occupants")
        '
        'lbl_NumOccupants
        '
        Me.lbl_NumOccupants.AutoSize = True
        Me.lbl_NumOccupants.Location = New System.Drawing.Point(0, 0)
        Me.lbl_NumOccupants.Margin = New System.Windows.Forms.Padding(0)
        Me.lbl_NumOccupants.Name = "lbl_NumOccupants"
        Me.lbl_NumOccupants.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lbl_NumOccupants.Size = New System.Drawing.Size(67, 19)
        Me.lbl_NumOccupants.TabIndex = 7
        Me.lbl_NumOccupants.Text = "Num Occupants"
        '
        'txt_AgeOfHome
        '
        Me.txt_AgeOfHome.Location = New System.Drawing.Point(70, 3)
        Me.txt_AgeOfHome.Name = "txt_AgeOfHome"
        Me.txt_AgeOfHome.Size = New System.Drawing.Size(40, 20)
        Me.txt_AgeOfHome.TabIndex = 9
        Me.txt_AgeOfHome.Text = "50"
        Me.txt_AgeOfHome.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.dwgToolTip.SetToolTip(Me.txt_AgeOfHome, "Age of building")
        '
        'lbl_AgeOfHome
        '
        Me.lbl_AgeOfHome.AutoSize = True
        Me.lbl_AgeOfHome.Location = New System.Drawing.Point(0, 0)
        Me.lbl_AgeOfHome.Margin = New System.Windows.Forms.Padding(0)
        Me.lbl_AgeOfHome.Name = "lbl_AgeOfHome"
        Me.lbl_AgeOfHome.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lbl_AgeOfHome.Size = New System.Drawing.Size(67, 19)
        Me.lbl_AgeOfHome.TabIndex = 7
        Me.lbl_AgeOfHome.Text = "Age of Home"
        '
        'lbl_AgeOfHome2
        '
        Me.lbl_AgeOfHome2.AutoSize = True
        Me.lbl_AgeOfHome2.Location = New System.Drawing.Point(103, 0)
        Me.lbl_AgeOfHome2.Margin = New System.Windows.Forms.Padding(0)
        Me.lbl_AgeOfHome2.Name = "lbl_AgeOfHome2"
        Me.lbl_AgeOfHome2.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lbl_AgeOfHome2.Size = New System.Drawing.Size(32, 19)
        Me.lbl_AgeOfHome2.TabIndex = 10
        Me.lbl_AgeOfHome2.Text = "years"
        '
        'GeomErrorsTxtBox
        '
        Me.GeomErrorsTxtBox.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.GeomErrorsTxtBox.Location = New System.Drawing.Point(457, 453)
        Me.GeomErrorsTxtBox.Multiline = True
        Me.GeomErrorsTxtBox.Name = "GeomErrorsTxtBox"
        Me.GeomErrorsTxtBox.ReadOnly = True
        Me.GeomErrorsTxtBox.Size = New System.Drawing.Size(435, 56)
        Me.GeomErrorsTxtBox.TabIndex = 48
        '
        'btn_RenderLeft
        '
        Me.btn_RenderLeft.Image = CType(resources.GetObject("btn_RenderLeft.Image"), System.Drawing.Image)
        Me.btn_RenderLeft.Location = New System.Drawing.Point(850, 401)
        Me.btn_RenderLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_RenderLeft.Name = "btn_RenderLeft"
        Me.btn_RenderLeft.Size = New System.Drawing.Size(31, 32)
        Me.btn_RenderLeft.TabIndex = 52
        Me.dwgToolTip.SetToolTip(Me.btn_RenderLeft, "Left view")
        Me.btn_RenderLeft.UseVisualStyleBackColor = True
        '
        'btn_RenderBack
        '
        Me.btn_RenderBack.Image = CType(resources.GetObject("btn_RenderBack.Image"), System.Drawing.Image)
        Me.btn_RenderBack.Location = New System.Drawing.Point(819, 401)
        Me.btn_RenderBack.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_RenderBack.Name = "btn_RenderBack"
        Me.btn_RenderBack.Size = New System.Drawing.Size(31, 32)
        Me.btn_RenderBack.TabIndex = 51
        Me.dwgToolTip.SetToolTip(Me.btn_RenderBack, "Back view")
        Me.btn_RenderBack.UseVisualStyleBackColor = True
        '
        'btn_RenderRight
        '
        Me.btn_RenderRight.Image = CType(resources.GetObject("btn_RenderRight.Image"), System.Drawing.Image)
        Me.btn_RenderRight.Location = New System.Drawing.Point(788, 401)
        Me.btn_RenderRight.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_RenderRight.Name = "btn_RenderRight"
        Me.btn_RenderRight.Size = New System.Drawing.Size(31, 32)
        Me.btn_RenderRight.TabIndex = 50
        Me.dwgToolTip.SetToolTip(Me.btn_RenderRight, "Right view")
        Me.btn_RenderRight.UseVisualStyleBackColor = True
        '
        'btn_RenderFront
        '
        Me.btn_RenderFront.Image = CType(resources.GetObject("btn_RenderFront.Image"), System.Drawing.Image)
        Me.btn_RenderFront.Location = New System.Drawing.Point(757, 401)
        Me.btn_RenderFront.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_RenderFront.Name = "btn_RenderFront"
        Me.btn_RenderFront.Size = New System.Drawing.Size(31, 32)
        Me.btn_RenderFront.TabIndex = 49
        Me.dwgToolTip.SetToolTip(Me.btn_RenderFront, "Front view")
        Me.btn_RenderFront.UseVisualStyleBackColor = True
        '
        'DrawingButtonGroup
        '
        Me.DrawingButtonGroup.Controls.Add(Me.RedoButton)
        Me.DrawingButtonGroup.Controls.Add(Me.ZoomMinusButton)
        Me.DrawingButtonGroup.Controls.Add(Me.ZoomPlusButton)
        Me.DrawingButtonGroup.Controls.Add(Me.UndoButton)
        Me.DrawingButtonGroup.Location = New System.Drawing.Point(373, 408)
        Me.DrawingButtonGroup.Name = "DrawingButtonGroup"
        Me.DrawingButtonGroup.Padding = New System.Windows.Forms.Padding(0)
        Me.DrawingButtonGroup.Size = New System.Drawing.Size(96, 25)
        Me.DrawingButtonGroup.TabIndex = 53
        Me.DrawingButtonGroup.TabStop = False
        '
        'RedoButton
        '
        Me.RedoButton.Image = CType(resources.GetObject("RedoButton.Image"), System.Drawing.Image)
        Me.RedoButton.Location = New System.Drawing.Point(71, 0)
        Me.RedoButton.Name = "RedoButton"
        Me.RedoButton.Size = New System.Drawing.Size(25, 25)
        Me.RedoButton.TabIndex = 7
        Me.dwgToolTip.SetToolTip(Me.RedoButton, "Redo Drawing")
        Me.RedoButton.UseVisualStyleBackColor = True
        '
        'ZoomMinusButton
        '
        Me.ZoomMinusButton.Image = CType(resources.GetObject("ZoomMinusButton.Image"), System.Drawing.Image)
        Me.ZoomMinusButton.Location = New System.Drawing.Point(24, 0)
        Me.ZoomMinusButton.Name = "ZoomMinusButton"
        Me.ZoomMinusButton.Size = New System.Drawing.Size(25, 25)
        Me.ZoomMinusButton.TabIndex = 9
        Me.dwgToolTip.SetToolTip(Me.ZoomMinusButton, "Zoom Out")
        Me.ZoomMinusButton.UseVisualStyleBackColor = True
        '
        'ZoomPlusButton
        '
        Me.ZoomPlusButton.Image = CType(resources.GetObject("ZoomPlusButton.Image"), System.Drawing.Image)
        Me.ZoomPlusButton.Location = New System.Drawing.Point(0, 0)
        Me.ZoomPlusButton.Name = "ZoomPlusButton"
        Me.ZoomPlusButton.Size = New System.Drawing.Size(25, 25)
        Me.ZoomPlusButton.TabIndex = 8
        Me.dwgToolTip.SetToolTip(Me.ZoomPlusButton, "Zoom In")
        Me.ZoomPlusButton.UseVisualStyleBackColor = True
        '
        'UndoButton
        '
        Me.UndoButton.Image = CType(resources.GetObject("UndoButton.Image"), System.Drawing.Image)
        Me.UndoButton.Location = New System.Drawing.Point(48, 0)
        Me.UndoButton.Name = "UndoButton"
        Me.UndoButton.Size = New System.Drawing.Size(25, 25)
        Me.UndoButton.TabIndex = 6
        Me.dwgToolTip.SetToolTip(Me.UndoButton, "Undo Drawing")
        Me.UndoButton.UseVisualStyleBackColor = True
        '
        'mnu_Render
        '
        Me.mnu_Render.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZoomInToolStripMenuItem, Me.ZoomOutToolStripMenuItem, Me.ResetViewToolStripMenuItem, Me.ShowGroundPlaneToolStripMenuItem, Me.ShowNorthArrowToolStripMenuItem, Me.HideNeighborsToolStripMenuItem, Me.DebugToolStripMenuItem, Me.ToolStripSeparator3, Me.HelpToolStripMenuItem})
        Me.mnu_Render.Name = "mnu_Render"
        Me.mnu_Render.Size = New System.Drawing.Size(179, 208)
        '
        'ZoomInToolStripMenuItem
        '
        Me.ZoomInToolStripMenuItem.Name = "ZoomInToolStripMenuItem"
        Me.ZoomInToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.ZoomInToolStripMenuItem.Text = "Zoom &In"
        '
        'ZoomOutToolStripMenuItem
        '
        Me.ZoomOutToolStripMenuItem.Name = "ZoomOutToolStripMenuItem"
        Me.ZoomOutToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.ZoomOutToolStripMenuItem.Text = "Zoom &Out"
        '
        'ResetViewToolStripMenuItem
        '
        Me.ResetViewToolStripMenuItem.Name = "ResetViewToolStripMenuItem"
        Me.ResetViewToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.ResetViewToolStripMenuItem.Text = "&Reset View"
        '
        'ShowGroundPlaneToolStripMenuItem
        '
        Me.ShowGroundPlaneToolStripMenuItem.Name = "ShowGroundPlaneToolStripMenuItem"
        Me.ShowGroundPlaneToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.ShowGroundPlaneToolStripMenuItem.Text = "Show &Ground Plane"
        '
        'ShowNorthArrowToolStripMenuItem
        '
        Me.ShowNorthArrowToolStripMenuItem.Name = "ShowNorthArrowToolStripMenuItem"
        Me.ShowNorthArrowToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.ShowNorthArrowToolStripMenuItem.Text = "Show &North Arrow"
        '
        'HideNeighborsToolStripMenuItem
        '
        Me.HideNeighborsToolStripMenuItem.Name = "HideNeighborsToolStripMenuItem"
        Me.HideNeighborsToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.HideNeighborsToolStripMenuItem.Text = "Hide N&eighbors"
        '
        'DebugToolStripMenuItem
        '
        Me.DebugToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowRoofToolStripMenuItem, Me.ShowSplitSurfacesToolStripMenuItem})
        Me.DebugToolStripMenuItem.Name = "DebugToolStripMenuItem"
        Me.DebugToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.DebugToolStripMenuItem.Text = "&Debug"
        '
        'ShowRoofToolStripMenuItem
        '
        Me.ShowRoofToolStripMenuItem.Name = "ShowRoofToolStripMenuItem"
        Me.ShowRoofToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.ShowRoofToolStripMenuItem.Text = "Show &Roof"
        '
        'ShowSplitSurfacesToolStripMenuItem
        '
        Me.ShowSplitSurfacesToolStripMenuItem.Name = "ShowSplitSurfacesToolStripMenuItem"
        Me.ShowSplitSurfacesToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.ShowSplitSurfacesToolStripMenuItem.Text = "Show Split &Surfaces"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(175, 6)
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'mnu_Draw
        '
        Me.mnu_Draw.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem, Me.ClearBuildingToolStripMenuItem, Me.ToolStripSeparator1, Me.ShowOutlineBelowToolStripMenuItem, Me.ShowOutlineAboveToolStripMenuItem, Me.ToolStripSeparator2, Me.DrawHelpToolStripMenuItem})
        Me.mnu_Draw.Name = "mnu_Draw"
        Me.mnu_Draw.Size = New System.Drawing.Size(227, 192)
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.UndoToolStripMenuItem.Text = "&Undo"
        '
        'RedoToolStripMenuItem
        '
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.RedoToolStripMenuItem.Text = "&Redo"
        '
        'ClearBuildingToolStripMenuItem
        '
        Me.ClearBuildingToolStripMenuItem.Name = "ClearBuildingToolStripMenuItem"
        Me.ClearBuildingToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.ClearBuildingToolStripMenuItem.Text = "Clear Buildi&ng"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(223, 6)
        '
        'ShowOutlineBelowToolStripMenuItem
        '
        Me.ShowOutlineBelowToolStripMenuItem.Checked = True
        Me.ShowOutlineBelowToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowOutlineBelowToolStripMenuItem.Name = "ShowOutlineBelowToolStripMenuItem"
        Me.ShowOutlineBelowToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.ShowOutlineBelowToolStripMenuItem.Text = "Show Outline of Level &Below"
        '
        'ShowOutlineAboveToolStripMenuItem
        '
        Me.ShowOutlineAboveToolStripMenuItem.Checked = True
        Me.ShowOutlineAboveToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowOutlineAboveToolStripMenuItem.Name = "ShowOutlineAboveToolStripMenuItem"
        Me.ShowOutlineAboveToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.ShowOutlineAboveToolStripMenuItem.Text = "Show Outline of Level &Above"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(223, 6)
        '
        'DrawHelpToolStripMenuItem
        '
        Me.DrawHelpToolStripMenuItem.Name = "DrawHelpToolStripMenuItem"
        Me.DrawHelpToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.DrawHelpToolStripMenuItem.Text = "&Help"
        '
        'dwgToolTip
        '
        Me.dwgToolTip.AutoPopDelay = 5000
        Me.dwgToolTip.InitialDelay = 500
        Me.dwgToolTip.ReshowDelay = 100
        '
        'clSelected
        '
        Me.clSelected.HeaderText = ""
        Me.clSelected.Name = "clSelected"
        Me.clSelected.Width = 20
        '
        'clUnit
        '
        Me.clUnit.HeaderText = "#"
        Me.clUnit.Name = "clUnit"
        Me.clUnit.ReadOnly = True
        Me.clUnit.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clUnit.Width = 25
        '
        'clBeds
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clBeds.DefaultCellStyle = DataGridViewCellStyle2
        Me.clBeds.HeaderText = "Beds"
        Me.clBeds.Name = "clBeds"
        Me.clBeds.Width = 45
        '
        'clBaths
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clBaths.DefaultCellStyle = DataGridViewCellStyle3
        Me.clBaths.HeaderText = "Baths"
        Me.clBaths.Name = "clBaths"
        Me.clBaths.Width = 45
        '
        'clFFA
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clFFA.DefaultCellStyle = DataGridViewCellStyle4
        Me.clFFA.HeaderText = "Finished (sqft)"
        Me.clFFA.Name = "clFFA"
        Me.clFFA.ReadOnly = True
        Me.clFFA.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clFFA.Width = 50
        '
        'clRemove
        '
        Me.clRemove.HeaderText = ""
        Me.clRemove.Name = "clRemove"
        Me.clRemove.Visible = False
        Me.clRemove.Width = 20
        '
        'PlanViewFrame
        '
        Me.PlanViewFrame.AutoScroll = True
        Me.PlanViewFrame.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PlanViewFrame.Controls.Add(Me.PlanView)
        Me.PlanViewFrame.Location = New System.Drawing.Point(304, 39)
        Me.PlanViewFrame.Name = "PlanViewFrame"
        Me.PlanViewFrame.PlanView = Nothing
        Me.PlanViewFrame.Size = New System.Drawing.Size(198, 147)
        Me.PlanViewFrame.TabIndex = 24
        '
        'PlanView
        '
        Me.PlanView.DwgGeo = Nothing
        Me.PlanView.Location = New System.Drawing.Point(3, 4)
        Me.PlanView.Name = "PlanView"
        Me.PlanView.Size = New System.Drawing.Size(181, 126)
        Me.PlanView.TabIndex = 0
        '
        'GeometryControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.DrawingButtonGroup)
        Me.Controls.Add(Me.btn_RenderLeft)
        Me.Controls.Add(Me.btn_RenderBack)
        Me.Controls.Add(Me.btn_RenderRight)
        Me.Controls.Add(Me.btn_RenderFront)
        Me.Controls.Add(Me.GeomErrorsTxtBox)
        Me.Controls.Add(Me.LevelsPanel)
        Me.Controls.Add(Me.DataPanel)
        Me.Controls.Add(Me.lbl_DrawScale)
        Me.Controls.Add(Me.lbl_DrawFront)
        Me.Controls.Add(Me.LevelInfoPanel)
        Me.Controls.Add(Me.PlanViewFrame)
        Me.Controls.Add(Me.SpacesPanel)
        Me.Name = "GeometryControl"
        Me.Size = New System.Drawing.Size(909, 534)
        Me.SpacesPanel.ResumeLayout(False)
        Me.SpacesPanel.PerformLayout()
        Me.LevelInfoPanel.ResumeLayout(False)
        Me.LevelInfoPanel.PerformLayout()
        Me.LevelsPanel.ResumeLayout(False)
        Me.LevelsPanel.PerformLayout()
        Me.DataPanel.ResumeLayout(False)
        Me.DataPanel.PerformLayout()
        Me.DrawingButtonGroup.ResumeLayout(False)
        Me.mnu_Render.ResumeLayout(False)
        Me.mnu_Draw.ResumeLayout(False)
        Me.PlanViewFrame.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

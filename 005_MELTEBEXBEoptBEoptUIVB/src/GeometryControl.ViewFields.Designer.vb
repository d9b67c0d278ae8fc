Partial Class GeometryControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents SpacesPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblSpaces As System.Windows.Forms.Label
    Friend WithEvents PlanViewFrame As DrawingFrame
    Friend WithEvents PlanView As Drawing
    Friend WithEvents LevelInfoPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents roofPitchLbl As System.Windows.Forms.Label
    Friend WithEvents roofTypeLbl As System.Windows.Forms.Label
    Friend WithEvents wallHeightTxtBox As System.Windows.Forms.TextBox
    Friend WithEvents roofTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents roofPitchComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents crawlspaceHtLbl As System.Windows.Forms.Label
    Friend WithEvents basementHeightTxtBox As System.Windows.Forms.TextBox
    Friend WithEvents basementHtLbl As System.Windows.Forms.Label
    Friend WithEvents crawlspaceHeightTxtBox As System.Windows.Forms.TextBox
    Friend WithEvents wallHeightUnitsLbl As System.Windows.Forms.Label
    Friend WithEvents crawlspaceHtUnitsLbl As System.Windows.Forms.Label
    Friend WithEvents basementHtUnitsLbl As System.Windows.Forms.Label
    Friend WithEvents foundationAGHeightTxtBox As System.Windows.Forms.TextBox
    Friend WithEvents foundationAGHtLbl As System.Windows.Forms.Label
    Friend WithEvents foundationAGHtUnitsLbl As System.Windows.Forms.Label
    Friend WithEvents wallHeightLbl As System.Windows.Forms.Label
    Friend WithEvents lbl_DrawScale As System.Windows.Forms.Label
    Friend WithEvents lbl_DrawFront As System.Windows.Forms.Label
    Friend WithEvents LevelsPanel As System.Windows.Forms.Panel
    Friend WithEvents RoofLvlBtn As System.Windows.Forms.RadioButton
    Friend WithEvents FourthLvlBtn As System.Windows.Forms.RadioButton
    Friend WithEvents ThirdLvlBtn As System.Windows.Forms.RadioButton
    Friend WithEvents SecondLvlBtn As System.Windows.Forms.RadioButton
    Friend WithEvents FirstLvlBtn As System.Windows.Forms.RadioButton
    Friend WithEvents FoundationLvlBtn As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DataPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GeomErrorsTxtBox As System.Windows.Forms.TextBox
    Friend WithEvents btn_RenderLeft As System.Windows.Forms.Button
    Friend WithEvents btn_RenderBack As System.Windows.Forms.Button
    Friend WithEvents btn_RenderRight As System.Windows.Forms.Button
    Friend WithEvents btn_RenderFront As System.Windows.Forms.Button
    Friend WithEvents DrawingButtonGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ZoomMinusButton As System.Windows.Forms.Button
    Friend WithEvents ZoomPlusButton As System.Windows.Forms.Button
    Friend WithEvents RedoButton As System.Windows.Forms.Button
    Friend WithEvents UndoButton As System.Windows.Forms.Button
    Friend WithEvents mnu_Render As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ZoomInToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomOutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class

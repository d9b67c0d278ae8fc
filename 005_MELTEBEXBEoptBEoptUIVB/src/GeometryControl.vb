' Declares the designer half of a Windows Forms user control: its menu items, tooltip, input
' boxes, labels and grid columns, an OpenTK GLControl, a link to a BEopt case, private Boolean
' flags and a StatusMessage event. Dispose releases the designer component container before the
' base control's disposal.
Imports System.ComponentModel
Imports OpenTK
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class GeometryControl
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers in other parts of this partial class attach through Handles
    ''' clauses, and reassigning a field moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents ShowGroundPlaneToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShowNorthArrowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HideNeighborsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DebugToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShowRoofToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShowSplitSurfacesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents mnu_Draw As ContextMenuStrip
    Friend WithEvents UndoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RedoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ClearBuildingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ShowOutlineBelowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShowOutlineAboveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents DrawHelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents dwgToolTip As ToolTip
    Friend WithEvents txt_AgeOfHome As TextBox
    Friend WithEvents cmb_NumBaths As ComboBox
    Friend WithEvents cmb_NumBeds As ComboBox
    Friend WithEvents lbl_AgeOfHome As Label
    Friend WithEvents lbl_AgeOfHome2 As Label
    Friend WithEvents lbl_FFA As Label
    Friend WithEvents txt_FFA As TextBox
    Friend WithEvents cmb_NumOccupants As ComboBox
    Friend WithEvents lbl_FFA2 As Label
    Friend WithEvents lbl_NumBeds As Label
    Friend WithEvents lbl_NumBaths As Label
    Friend WithEvents lbl_NumOccupants As Label
    Friend WithEvents roofStructureLbl As Label
    Friend WithEvents roofStructureComboBox As ComboBox
    Friend WithEvents HelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents pierbeamHtLbl As Label
    Friend WithEvents pierbeamHeightTxtBox As TextBox
    Friend WithEvents pierbeamHtUnitsLbl As Label
    Friend WithEvents clSelected As DataGridViewCheckBoxColumn
    Friend WithEvents clUnit As DataGridViewTextBoxColumn
    ''' <summary>
    ''' As combo box columns, cell values must match an entry in each column's item list or the grid
    ''' raises its DataError event.
    ''' </summary>
    Friend WithEvents clBeds As DataGridViewComboBoxColumn
    Friend WithEvents clBaths As DataGridViewComboBoxColumn
    Friend WithEvents clFFA As DataGridViewTextBoxColumn
    Friend WithEvents clRemove As DataGridViewButtonColumn

    ''' <summary>
    ''' Declared without WithEvents, so Handles clauses cannot target it and handlers must be
    ''' attached with AddHandler.
    ''' </summary>
    Public GlControl1 As OpenTK.GLControl

    Public parentCase As BEopt.ObjLibCS.BEoptCase

    ''' <summary>
    ''' Boolean fields start False, so this and the flags below read False until code assigns them.
    ''' </summary>
    Private loaded As Boolean

    Private MouseOverRenderControl As Boolean
    Private MouseOverDrawControl As Boolean
    Private SkipGeometryChangeEvent As Boolean
    Private LevelIsChanging As Boolean

    Dim spaceButtons As SpaceRadioBtn()

    Private Const RenderMinimize As String = "Min"
    Private Const RenderMaximize As String = "Max"
    ReadOnly RenderingIsExpanded As Boolean

    ''' <summary>
    ''' Subscribers must match the StatusMessageEventHandler delegate; raising it with none attached
    ''' does nothing.
    ''' </summary>
    Public Event StatusMessage As StatusMessageEventHandler

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even if disposing the container throws.
        Try
            ' The container is disposed only on an explicit Dispose call, not during finalization,
            ' and only if it was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

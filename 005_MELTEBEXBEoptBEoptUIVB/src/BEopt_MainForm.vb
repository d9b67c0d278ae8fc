' Declares fields for a partial Windows Forms class, holding the form's run and tab state, a
' logger, the designer's component container, and menu items whose events the class's other
' partial parts can handle.
Imports System.Windows.Forms
Imports System.Threading

Imports ObjectLibraryCS
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.CommonEnums
Imports System.ComponentModel
Imports MELTEBEX.BEopt.UICS
Imports NLog

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared, so one Errors reference belongs to the class rather than to each form instance.
    ''' </summary>
    Private Shared _errorWindow As Errors
    Private _runMgrState As RunMgrState
    Private _runMsgStr As String
    Private _allowCaseSwitchWhileRunningSims As Boolean
    Private _caseTabNumToSelect As Integer
    Private _selectedTab As CaseTabPage
    Private _lastTabView As TabViewEnum
    Private _splashScreen As Splash
    Private _preventTitlebarSuffixStr As Boolean
    Private _unzipFinished As Boolean
    Private _simInputFileDir As String
    ''' <summary>
    ''' ReadOnly fields can only be assigned in a constructor or initializer, and the list reference
    ''' stays fixed while its contents can still change.
    ''' </summary>
    Private ReadOnly IsFormLoaded As Boolean
    Private ReadOnly RecentFileList As List(Of String)

    Private ReadOnly _logger As Logger

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these items' events through Handles clauses.
    ''' </summary>
    Friend WithEvents CopyDataToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents CopyDataToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents HVACCapacitieskBtuhrToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ComponentLoadsHeatingMBtuyrToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ComponentLoadsCoolingMBtuyrToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem As ToolStripMenuItem
End Class

' Partial, designer-generated user control for site settings, holding the connection-fee and
' electricity CO2e file-or-factor controls, the case and economics objects, width limits for
' project info, three public events, six number formats and the most recent fixed charges,
' marginal rates and states per fuel.
Imports MELTEBEX.BEopt.BEoptCommon

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SiteControl
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers attach to these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents cmbPVConnectionFee As ComboBox
    Friend WithEvents lblPVConnectionFee As Label
    Friend WithEvents txtPVConnectionFee As TextBox
    Friend WithEvents cmbEFElectricityCO2eFile As BEopt.BEoptCommon.BEoptComboBox
    Friend WithEvents rbEFElectricityCO2eFile As RadioButton
    Friend WithEvents rbEFElectricityCO2eFactor As RadioButton

#Region " Private, Protected Data"

    Private _BEoptCase As ObjLibCS.BEoptCase
    Private _Economics As ObjLibCS.Economics

    Const MaxProjInfoWidth As Integer = 400
    Const MinProjInfoWidth As Integer = 200

#End Region

#Region " Custom Events"

    ''' <summary>
    ''' These events can only be raised from code inside this class.
    ''' </summary>
    Public Event EPWdownloaded As EPWdownloadedEventHandler
    Public Event ProjInfoVisibilityChanged As ProjInfoVisibilityChangedEventHandler
    Public Event CustomRateUpdated As CustomRateUpdatedEventHandler

#End Region

    ''' <summary>
    ''' ReadOnly, so these formats can be set only in a declaration or constructor.
    ''' </summary>
    Private ReadOnly _nfi5 As System.Globalization.NumberFormatInfo
    Private ReadOnly _nfi4 As System.Globalization.NumberFormatInfo
    Private ReadOnly _nfi3 As System.Globalization.NumberFormatInfo
    Private ReadOnly _nfi2 As System.Globalization.NumberFormatInfo
    Private ReadOnly _nfi1 As System.Globalization.NumberFormatInfo
    Private ReadOnly _nfi0 As System.Globalization.NumberFormatInfo
    ''' <summary>
    ''' Unassigned, these Singles start at zero and the Strings at Nothing.
    ''' </summary>
    Private last_electric_fixed_charge As Single
    Private last_electric_marginal_rate As Single
    Private last_electric_state As String
    Private last_gas_fixed_charge As Single
    Private last_gas_marginal_rate As Single
    Private last_gas_state As String
    Private last_oil_state As String
    Private last_propane_state As String

End Class

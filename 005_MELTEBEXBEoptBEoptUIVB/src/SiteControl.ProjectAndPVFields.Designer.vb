Partial Class SiteControl
    Inherits System.Windows.Forms.UserControl
#Region " Windows Form Designer generated code "

    Friend WithEvents lblMarginalTaxRateState As System.Windows.Forms.Label
    Friend WithEvents lblEfficiencyLaborMultiplier As System.Windows.Forms.Label
    Friend WithEvents txtEfficiencyLaborCostMultiplier As System.Windows.Forms.TextBox
    Friend WithEvents lblEfficiencyMaterialMultiplier As System.Windows.Forms.Label
    Friend WithEvents txtEfficiencyMaterialCostMultiplier As System.Windows.Forms.TextBox
    Friend WithEvents lblDownPaymentUnits As System.Windows.Forms.Label
    Friend WithEvents txtDownPayment As System.Windows.Forms.TextBox
    Friend WithEvents lblDownPayment As System.Windows.Forms.Label
    Friend WithEvents rbRetrofitCash As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnPVincentives As System.Windows.Forms.Button
    Friend WithEvents btnEfficiencyIncentives As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblBldgName As System.Windows.Forms.Label
    Friend WithEvents lblBldgStreet As System.Windows.Forms.Label
    Friend WithEvents lblBldgCity As System.Windows.Forms.Label
    Friend WithEvents lblBldgState As System.Windows.Forms.Label
    Friend WithEvents lblBldgZip As System.Windows.Forms.Label
    Friend WithEvents lblBldgNotes As System.Windows.Forms.Label
    Friend WithEvents txtBldgNotes As System.Windows.Forms.TextBox
    Friend WithEvents txtBldgName As System.Windows.Forms.TextBox
    Friend WithEvents txtBldgStreet As System.Windows.Forms.TextBox
    Friend WithEvents txtBldgCity As System.Windows.Forms.TextBox
    Friend WithEvents txtBldgState As System.Windows.Forms.TextBox
    Friend WithEvents txtBldgZip As System.Windows.Forms.TextBox
    Friend WithEvents gbProject As System.Windows.Forms.GroupBox
    Friend WithEvents txtBldgCountry As System.Windows.Forms.TextBox
    Friend WithEvents lblBldgCountry As System.Windows.Forms.Label
    Friend WithEvents btnHideShow As System.Windows.Forms.Button
    Friend WithEvents pnlNetMetering As System.Windows.Forms.Panel
    Friend WithEvents pnlFeedInTariff As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtFeedInTariffValue As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents rbFeedInTariff As System.Windows.Forms.RadioButton
    Friend WithEvents rbNetMetering As System.Windows.Forms.RadioButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtFeedInTariffEscalation As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblFeedInTariffNote As System.Windows.Forms.Label
    Friend WithEvents rbUtilityRateSimple As System.Windows.Forms.RadioButton
    Friend WithEvents rbUtilityRateComplex As System.Windows.Forms.RadioButton
    Friend WithEvents pnlUtilityRateSimple As System.Windows.Forms.Panel
    Friend WithEvents rbComplexUserRateElec As System.Windows.Forms.RadioButton
    Friend WithEvents btnDeleteCustomRate As System.Windows.Forms.Button
    Friend WithEvents btnAddCustomRate As System.Windows.Forms.Button
    Friend WithEvents cmbCustomRate As MELTEBEX.BEopt.BEoptCommon.BEoptComboBox
    Friend WithEvents btnEditCustomRate As System.Windows.Forms.Button
    Friend WithEvents btnCopyOpenEIRate As System.Windows.Forms.Button
    Friend WithEvents lblIncentives As System.Windows.Forms.Label
    Friend WithEvents lblElecLine As System.Windows.Forms.Label
    Friend WithEvents lblGasLine As System.Windows.Forms.Label
    Friend WithEvents lblOilLine As System.Windows.Forms.Label
    Friend WithEvents lblPropaneLine As System.Windows.Forms.Label
    Friend WithEvents txtPVLaborCostMultiplier As System.Windows.Forms.TextBox
    Friend WithEvents txtPVMaterialCostMultiplier As System.Windows.Forms.TextBox
    Friend WithEvents lblPVMaterialMultiplier As System.Windows.Forms.Label
    Friend WithEvents lblPVLaborMultiplier As System.Windows.Forms.Label
#End Region

End Class

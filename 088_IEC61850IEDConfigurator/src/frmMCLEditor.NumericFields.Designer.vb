Partial Class frmMCLEditor
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents cmbAnIpSIUnit As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel26 As IEC61850_IED_Configurator.gTLP
    Friend WithEvents lblPublishGName As System.Windows.Forms.Label
    Friend WithEvents txtPublishGName As System.Windows.Forms.TextBox
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewIPAddressColumn1 As IEC61850_IED_Configurator.DataGridViewIPAddressColumn
    Friend WithEvents DataGridViewIPAddressColumn2 As IEC61850_IED_Configurator.DataGridViewIPAddressColumn
    Friend WithEvents DataGridViewIPAddressColumn3 As IEC61850_IED_Configurator.DataGridViewIPAddressColumn
    Friend WithEvents numEthernetDBLockTimeout As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numEthernetTCPKeepAlive As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numExtRefTargetValue As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numExtRefDataIndex As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numExtRefAppID As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numExtRefConfigRev As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numPublishConfigRev As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numPublishIncrement As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numPublishMaxTime As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numPublishMinTime As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents NumericUpDown1 As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents NumericUpDown2 As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents NumericUpDown3 As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numControl_sboTimeout As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numControls_DataIndex As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numControls_AppID As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numExtRefQualObjIdx As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numSNTPPollRate As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numMeas_Deadband As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents lblMissing_Deadband As System.Windows.Forms.Label
    Friend WithEvents numAnIpDataIdx As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numAnIpAppID As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numExtRefQualElmIdx As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numExtRefElmIndex As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numAnIpElmIdx As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents numCtrlElmIndex As IEC61850_IED_Configurator.NumericUpDownBase
    Friend WithEvents ethInterface1Control As IEC61850_IED_Configurator.EthernetInterfaceControl
End Class

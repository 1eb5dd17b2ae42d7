Partial Class frmMCLEditor
    Inherits System.Windows.Forms.Form


    Friend WithEvents txtIEDName As System.Windows.Forms.TextBox
    Friend WithEvents lblIEDName As System.Windows.Forms.Label
    Friend WithEvents tbrToolBar_EnterManualMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuMain_View_EnterManualMode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_Edit_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblEthernetTCPKeepAliveUnits As System.Windows.Forms.Label
    Friend WithEvents lblEthernetTCPKeepAlive As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMain_File_Close As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbrToolBar_Close As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmbExtRefDefault As System.Windows.Forms.ComboBox
    Friend WithEvents lblExtRefDefault As System.Windows.Forms.Label
    Friend WithEvents cmbExtRefExpression As System.Windows.Forms.ComboBox
    Friend WithEvents lblExtRefExpression As System.Windows.Forms.Label
    Friend WithEvents lblExtRefSrcPath As System.Windows.Forms.Label
    Friend WithEvents lblExtRefDataObjectIndex As System.Windows.Forms.Label
    Friend WithEvents cmbExtRefDataType As System.Windows.Forms.ComboBox
    Friend WithEvents lblExtRefAppID As System.Windows.Forms.Label
    Friend WithEvents txtExtRefDataset As System.Windows.Forms.TextBox
    Friend WithEvents lblExtRefDataset As System.Windows.Forms.Label
    Friend WithEvents lblExtRefConfigRev As System.Windows.Forms.Label
    Friend WithEvents txtExtRefGoID As System.Windows.Forms.TextBox
    Friend WithEvents lblExtRefGoID As System.Windows.Forms.Label
    Friend WithEvents lblPublishDataset As System.Windows.Forms.Label
    Friend WithEvents lblPublishConfigRev As System.Windows.Forms.Label
    Friend WithEvents txtPublishGoID As System.Windows.Forms.TextBox
    Friend WithEvents lblPublishGoID As System.Windows.Forms.Label
    Friend WithEvents macPubInterfaceMACAddress As MyControlLib.MACAddressControl
    Friend WithEvents macOldPubInterface1MACAddress As MyControlLib.MACAddressControl
    Friend WithEvents macOldPubInterface2MACAddress As MyControlLib.MACAddressControl
    Friend WithEvents numPubInterfaceVlanPriority As NumericUpDownBase
    Friend WithEvents numOldPubInterface1VlanPriority As NumericUpDownBase
    Friend WithEvents numOldPubInterface2VlanPriority As NumericUpDownBase
    Friend WithEvents numPubInterfaceVlanId As NumericUpDownBase
    Friend WithEvents numOldPubInterface1VlanId As NumericUpDownBase
    Friend WithEvents numOldPubInterface2VlanId As NumericUpDownBase
    Friend WithEvents numPubInterfaceAppID As NumericUpDownBase
    Friend WithEvents numOldPubInterface1AppID As NumericUpDownBase
    Friend WithEvents numOldPubInterface2AppID As NumericUpDownBase
    Friend WithEvents btnOldPubInterface1Copy As System.Windows.Forms.Button
    Friend WithEvents btnOldPubInterface2Copy As System.Windows.Forms.Button
    Friend WithEvents lblPubInterfaceVlanPriority As System.Windows.Forms.Label
    Friend WithEvents lblPubInterfaceVlanId As System.Windows.Forms.Label
    Friend WithEvents lblPubInterfaceAppID As System.Windows.Forms.Label
    Friend WithEvents lblPubInterfaceMACAddress As System.Windows.Forms.Label
    Friend WithEvents lblOldPubInterfaceVlanPriority As System.Windows.Forms.Label
    Friend WithEvents lblOldPubInterface1 As System.Windows.Forms.Label
    Friend WithEvents lblOldPubInterface2 As System.Windows.Forms.Label
End Class

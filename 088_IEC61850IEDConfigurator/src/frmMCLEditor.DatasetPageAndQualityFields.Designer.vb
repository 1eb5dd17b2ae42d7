Partial Class frmMCLEditor
    Inherits System.Windows.Forms.Form


    'Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtControls_SrcPath As gWatermarkTextBox.WatermarkTextbox

    ''' <summary>
    ''' WithEvents lets handlers elsewhere in this partial class bind with Handles clauses, so
    ''' renaming or removing any of these fields breaks those bindings at compile time.
    ''' </summary>
    Friend WithEvents txtUniqueID As System.Windows.Forms.TextBox
    Friend WithEvents lblUniqueID As System.Windows.Forms.Label
    Friend WithEvents chkExtRef_AssignQuality As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Controls from outside System.Windows.Forms, like this panel, need their assembly referenced
    ''' by the project or the form will not build.
    ''' </summary>
    Friend WithEvents agpExtRefQual As BlueActivity.Controls.AlphaGradientPanel
    Friend WithEvents lblErrorText As System.Windows.Forms.Label

    Friend WithEvents ColorWithAlpha1 As BlueActivity.Controls.ColorWithAlpha
    Friend WithEvents ColorWithAlpha2 As BlueActivity.Controls.ColorWithAlpha
    Friend WithEvents VIQual_Goose_QuickPick_button As System.Windows.Forms.Button
    Friend WithEvents lblExtRefQualBits As System.Windows.Forms.Label

    Friend WithEvents chkExtRef_QualOpBlocked As System.Windows.Forms.CheckBox
    Friend WithEvents chkExtRef_QualTest As System.Windows.Forms.CheckBox
    Friend WithEvents chkExtRef_QualSource As System.Windows.Forms.CheckBox
    Friend WithEvents chkExtRef_QualInvalid As System.Windows.Forms.CheckBox
    Friend WithEvents ExtRef_QualDetailButton As System.Windows.Forms.Button
    Friend WithEvents agpExtRefQualDetail As BlueActivity.Controls.AlphaGradientPanel
    Friend WithEvents lblQualDetail As System.Windows.Forms.Label
    Friend WithEvents txtExtRefQual_BitString As System.Windows.Forms.TextBox
    Friend WithEvents ColorWithAlpha3 As BlueActivity.Controls.ColorWithAlpha
    Friend WithEvents ColorWithAlpha4 As BlueActivity.Controls.ColorWithAlpha
    Friend WithEvents txtSCLSchemaVersion As System.Windows.Forms.TextBox
    Friend WithEvents lblSCL_SchemaVersion As System.Windows.Forms.Label

    ''' <summary>
    ''' A HelpProvider adds help properties to other controls on the form, so removing it drops
    ''' every help string set through it.
    ''' </summary>
    Friend WithEvents MyHelpProvider As System.Windows.Forms.HelpProvider

    Friend WithEvents gmpDataset As gPanelManager.Controls.gManagedPanel
    Friend WithEvents cglDataset As gCollapsableGroupBox.gCollapsableGroupBoxList
    Friend WithEvents GCollapsableGroupBox15 As gCollapsableGroupBox.gCollapsableGroupBox
    ''' <summary>
    ''' gTLP is not namespace-qualified, so it must resolve from this namespace or the project-level
    ''' imports.
    ''' </summary>
    Friend WithEvents TableLayoutPanel9 As gTLP
    Friend WithEvents txtDatset_Location As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DatSetLocation_Button As System.Windows.Forms.Button
    Friend WithEvents txtDatSet_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lvDatSet_FCDA As System.Windows.Forms.ListView
    Friend WithEvents colFCDA_Name As System.Windows.Forms.ColumnHeader
    Friend WithEvents imgDataset As System.Windows.Forms.ImageList
    Friend WithEvents TableLayoutPanel24 As gTLP
    Friend WithEvents gBarDataSet_GOOSE_Capacity2 As gBAR.ProgressBar
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Dataset_AddFCDA_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TableLayoutPanel2 As gTLP
    Friend WithEvents lvDatasetSummary As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents DatasetToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents FCDA_MoveUp_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FCDA_MoveDown_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FCDA_Add_ToolStripButton As System.Windows.Forms.ToolStripButton
End Class

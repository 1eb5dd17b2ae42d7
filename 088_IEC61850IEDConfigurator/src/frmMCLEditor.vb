' Holds the declarations of a Windows Forms form class: designer-created control references (table
' layouts, list views, combo boxes, numeric boxes, menu items, collapsible group boxes), editor
' state flags, error providers, filename strings and fixed constants. There are no methods here,
' so there is no call order or data path to follow. The WithEvents fields let Handles clauses in
' the class bind to those controls' events. Because it is a partial class, each field is shared by
' every method of frmMCLEditor and keeps its value for the life of the form instance.
Imports System.ComponentModel
Imports System.IO
Imports CommonLib
Imports CommonLib.cLogHelper
Imports ControlLib
Imports SCLLib
Imports MCLLib
Imports gPopup
Imports CIDLib
Imports IEDCommon
Imports IEDCommon.cIEDData
Imports IEDCommon.cIEDData.cDataSetDAStruct
Imports BlueActivity.Controls
Imports gPanelManager.Controls
Imports FPNLib
Imports InitLib
Imports IEDCommon.cControlData
Imports gMsgBox
Imports ICSharpCode.SharpZipLib.Core
Imports gCollapsableGroupBox.gCollapsableGroupBox
Imports Microsoft.VisualBasic.ApplicationServices

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' The array is declared without a size, so it is Nothing until an array is assigned, and
    ''' indexing it earlier throws a NullReferenceException.
    ''' </summary>
    Private portAssignmentsLabels() As Label
    ''' <summary>
    ''' These three panels are declared without WithEvents, so no Handles clause can attach to them
    ''' and their events need AddHandler.
    ''' </summary>
    Friend TableLayoutPanel10 As gTLP
    Friend TableLayoutPanel3 As gTLP
    Friend TableLayoutPanel23 As gTLP
    ''' <summary>
    ''' With WithEvents, assigning a new instance to the field moves every Handles-bound handler
    ''' from the old instance to the new one.
    ''' </summary>
    Friend WithEvents ctxDeadband_SetAllDbMenuItem As ToolStripMenuItem
    Friend WithEvents gmpGOOSESubCombined_Summary As gPanelManager.Controls.gManagedPanel
    Friend WithEvents gtlpGOOSESubCombinedSummary As gTLP
    Friend WithEvents lvGOOSESubCmb_UnMapped As ListView
    Friend WithEvents ColumnHeader11 As ColumnHeader
    Friend WithEvents lvGOOSESubCmb_Mapped As ListView
    Friend WithEvents ColumnHeader12 As ColumnHeader
    Friend WithEvents cglGOOSESubCombined_Summary As gCollapsableGroupBox.gCollapsableGroupBoxList
    Friend WithEvents gmpGOOSESub_Unmapped As gPanelManager.Controls.gManagedPanel
    Friend WithEvents cglGOOSESub_Unmapped As gCollapsableGroupBox.gCollapsableGroupBoxList
    Friend WithEvents GCollapsableGroupBox11 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents GTLP3 As gTLP
    Friend WithEvents Label38 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents txtGSEUnmapped_LD As TextBox
    Friend WithEvents cmbGSEUnmapped_assignment As ComboBox
    Friend WithEvents cmdGSEUnmapped_Assign As Button
    Friend WithEvents ExtRef_UnmapButton As Button
    Friend WithEvents UpdateConfigurationTemplateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents gmpMeas As gPanelManager.Controls.gManagedPanel
    Friend WithEvents cglMeas As gCollapsableGroupBox.gCollapsableGroupBoxList
    Friend WithEvents GCollapsableGroupBox19 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents GTLP5 As gTLP
    Friend WithEvents cmbMeas_Multiplier As ComboBox
    Friend WithEvents Label39 As Label
    Friend WithEvents GCollapsableGroupBox12 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents GTLP4 As gTLP
    Friend WithEvents Label29 As Label
    Friend WithEvents Label40 As Label
    Friend WithEvents Label37 As Label
    Friend WithEvents Label41 As Label
    Friend WithEvents numMeas_max As NumericUpDownEx
    Friend WithEvents numMeas_min As NumericUpDownEx
    Friend WithEvents GCollapsableGroupBox20 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents GTLP6 As gTLP
    Friend WithEvents cmdMeas_SetDeadband As Button
    Friend WithEvents gmpMeas_Summary As gPanelManager.Controls.gManagedPanel
    Friend WithEvents cglMeas_Summary As gCollapsableGroupBox.gCollapsableGroupBoxList
    Friend WithEvents GTLP7 As gTLP
    Friend WithEvents lvMeas_Summary As ListView
    Friend WithEvents ColumnHeader13 As ColumnHeader
    Friend WithEvents ctxDeadband_SetAllRangeMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents ctxDeadband_SetAllDbRngMenuItem As ToolStripMenuItem
    Friend WithEvents ColumnHeader14 As ColumnHeader
    Friend WithEvents ColumnHeader15 As ColumnHeader
    Friend WithEvents ColumnHeader16 As ColumnHeader
    Friend WithEvents gseSubSepBar As ToolStripSeparator
    Friend WithEvents ClearMappingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ClearToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ClearAllMappingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UnmapMappingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UnmapSelectedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ethInterface2Control As EthernetInterfaceControl
    Friend WithEvents txtExtRefSrcCbName As TextBox
    Friend WithEvents lblExtRefSrcCbName As Label

#Region "Declarations"

#Region "Variables"

    ''' <summary>
    ''' Public fields that code outside the form can read and write; ErrorMsgs stays Nothing until a
    ''' List is assigned, so calling Add before that throws.
    ''' </summary>
    Public ShowMsgs As Boolean
    Public ErrorMsgs As List(Of String)

    ''' <summary>
    ''' Public, so a caller can set this folder before or after the form is shown.
    ''' </summary>
    Public OriginalSCDFileFolder As String

    ''' <summary>
    ''' These error-provider references start as Nothing, and each must be created before it is
    ''' used.
    ''' </summary>
    Private m_RCB_Dataset_error As cMCL_ErrorProvider
    Private m_RCB_ID_error As cMCL_ErrorProvider

    Private m_MCLDataScratchPad As cMCLData
    Private m_IED As cIEDIdentification

    ''' <summary>
    ''' Both fields are Booleans that default to False, and nothing in these declarations links them
    ''' to each other.
    ''' </summary>
    Private m_IsP40 As Boolean
    Private m_IsP30 As Boolean
    Private m_bSingleClient As Boolean

    ''' <summary>
    ''' Reference fields that stay Nothing until assigned.
    ''' </summary>
    Private m_MultiplierEnum As cConf_DA.cEnumValues
    Private m_SIUnitEnum As cConf_DA.cEnumValues
    Private m_CusValidated As Boolean

    ' Directory and Filename information which stores the files that have been opened
    '   Changes of possible filenames
    Private m_SavedFilename As String
    ''' <summary>
    ''' These strings default to Nothing, not to an empty string, so a string comparison or a Length
    ''' call on an unassigned one needs a null check first.
    ''' </summary>
    Private m_SourceFilename As String
    Private m_Source_IED_Name As String
    Private m_Source_SCL_filename As String
    Private m_Associated_ICD_file As String
    Private m_SCL_Schema_ver As String
    Private m_SchemaErr As String

    ' Persisted properties for ability to clone
    Private m_LastIEDName As String
    Private m_LastDatSetName As String
    Private m_LastMultiplier As String
    Private m_LastSubstationID As String
    Private m_LastClientData As String

    ' Enable specifying the type of diaglogue box this is
    Private m_FormTitleType As cFormTitles.MyFormType

#End Region


#Region "Constants"

    ''' <summary>
    ''' Constant key string; any lookup using it must match this exact text.
    ''' </summary>
    Private Const CONFDA_CTL_KEY As String = "ConfDAValue"

    ''' <summary>
    ''' The flag text is 8 characters long, within the 20-character limit declared below.
    ''' </summary>
    Private Const MCL_EDITED_FLAG_FOR_VERSION_ID As String = "(edited)"
    Private Const MCL_EDITED_MAXTEXTLENGTH As Integer = 20

    ''' <summary>
    ''' In each pair the edition-2 step is 10000 and the edition-1 step is 1, so adding the
    ''' edition-2 step once to 10000 gives 20000, while adding the edition-1 step gives 10001.
    ''' </summary>
    Private Const CONF_REV_INCREMENT_RCB_ED_2 As Integer = 10000
    Private Const CONF_REV_INCREMENT_RCB_ED_1 As Integer = 1
    Private Const CONF_REV_INCREMENT_GCB_ED_2 As Integer = 10000
    Private Const CONF_REV_INCREMENT_GCB_ED_1 As Integer = 1

    ''' <summary>
    ''' Literal texts; any comparison against them has to match the exact spelling and spacing.
    ''' </summary>
    Private Const TV_PAGE_CTL_ORDRUN As String = "Uniqueness of Control"
    Private Const TV_PAGE_CTL_OBJ As String = "Control Objects"

    Private Const TV_PAGE_SNTP_GENERAL As String = "General config"
    Private Const TV_PAGE_EXTREF_MAPPED As String = "Mapped Inputs"
    Private Const TV_PAGE_EXTREF_UNMAPPED As String = "Unmapped Inputs"

    ''' <summary>
    ''' The value starts with a space, so when it is concatenated after a name it reads "Name (*)".
    ''' </summary>
    Private Const PB_GOOSE_PUBLISHING_DISTINCT As String = " (*)"

    ''' <summary>
    ''' A compile-time constant of 100, so changing it requires a rebuild.
    ''' </summary>
    Private Const Maximum_dataset_size As Integer = 100

#End Region

    '   Private variable dimension
    Private m_GOOSE_Dataset_error As cMCL_ErrorProvider
    Private m_Dataset_name_error As cMCL_ErrorProvider

    Private m_GCB_name_error As cMCL_ErrorProvider

    ''' <summary>
    ''' Dim at class scope declares Private fields, so these have the same access as the Private
    ''' fields around them.
    ''' </summary>
    Dim m_Init As Boolean
    Dim m_BlockChangeMarker As Boolean
    Private m_MergeWithTemplate As Boolean

    Private m_ChangeIsSCDRelated As Boolean

    ''' <summary>
    ''' A Private field declared with Dim that defaults to False.
    ''' </summary>
    Dim m_bSaveCancelled As Boolean

    ' this information will be used to determine how to prompt the user if they try to exit having made a change to the file
    Private m_EditedFlagOnLoad As Boolean

    ''' <summary>
    ''' A single tooltip reference held for the whole form, which stays Nothing until created.
    ''' </summary>
    Private m_ToolTip As gToolTip


#Region "MyControl"
#End Region

    ''' <summary>
    ''' Holds a reference to a Control, which is Nothing until one is assigned.
    ''' </summary>
    Private m_CopyControl As Control

    ' set manually in Main() when running in production mode, set to True when testing MCL only
    Private m_InitDefaultLookAndFeel As Boolean

#End Region

    ''' <summary>
    ''' Private because it is declared with Dim at class scope, and Nothing until set.
    ''' </summary>
    Dim m_ExtRefGooseName As String

    ''' <summary>
    ''' A public path string that callers outside the form can set.
    ''' </summary>
    Public sourcePath As String

    ''' <summary>
    ''' Both flags start as False when the form is created.
    ''' </summary>
    Private isNoVLANSTooltipShown As Boolean
    Private isNoPortAssignmentTooltipShown As Boolean
End Class

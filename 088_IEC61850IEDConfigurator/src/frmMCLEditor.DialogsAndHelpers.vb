#Region "Imports statements"

Imports CommunicationsLib
Imports IED_Configurator
Imports IEDCommon.Common
Imports IEDCommon.SCL_DATA_MODEL_WRAPPER.Generic_Signal
Imports MCLLib

Imports SCLLib.SCL_DATA_MODEL
Imports SCLLib.SCL_DATA_MODEL.Generator

#End Region ' Imports statements

Partial Public Class frmMCLEditor
  Inherits System.Windows.Forms.Form

#Region "Partial Public class"

  ''' <summary>
  ''' Shows the dialog box for selecting the file the configuration is exported to.
  ''' </summary>
  ''' <returns>The selected file name, or an empty string</returns>
  Private Function Show_export_SCL_DialogBox() As String

    Dim FileName As String = String.Empty

    Try
      Dim Dlg As New SaveFileDialog()
      Dlg.CheckPathExists = True
      Dlg.Title = My.Resources.TITLE_EXPORT_FILE
      Dlg.AddExtension = True

      ' Edition 1 exports CID files, any other edition IID files.
      If (CDbl(My.Settings.IEC_Edition) = 1) Then
        Dlg.Filter = My.Resources.FILETYPE_CID & " (CID)|*.CID"
      Else
        Dlg.Filter = My.Resources.FILETYPE_IID & " (IID)|*.IID"
      End If

      ' Only the base name is offered, so the chosen filter decides the extension.
      Dlg.FileName = System.IO.Path.GetFileNameWithoutExtension(m_SavedFilename)

      If (Dlg.ShowDialog(DirectCast(MyParentControl, IWin32Window)) = DialogResult.OK) Then
        ' DefaultExt is appended when the name has no extension.
        If (String.IsNullOrEmpty(System.IO.Path.GetExtension(Dlg.FileName)) = True) Then
          FileName = Dlg.FileName & "." & Dlg.DefaultExt
        Else
          FileName = Dlg.FileName
        End If
      End If

    Catch ex As System.Security.SecurityException
      ' A missing permission ends up like a cancelled dialog: the result is an empty string.
      cApplicationMessageBox.Show(My.Resources.ERROR_INCORRECT_PRIVILEGES & ControlChars.NewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Information)
      FileName = String.Empty
    End Try

    Return FileName

  End Function

  ''' <summary>
  ''' Shows the dialog box for selecting the file the GOOSE quick pick is read from.
  ''' </summary>
  ''' <returns>The selected file name, or an empty string</returns>
  Private Function Show_GOOSE_QuickPick_DialogBox() As String

    Dim FileName As String = String.Empty

    Try
      Dim Dlg As New OpenFileDialog()
      Dlg.CheckPathExists = True
      Dlg.Title = My.Resources.TITLE_GOOSE_QUICK_PICK
      Dlg.AddExtension = True
      Dlg.DefaultExt = ".IID"

      ' MCL is offered only for edition 1.
      If (CDbl(My.Settings.IEC_Edition) = 1) Then
        Dlg.Filter = My.Resources.FILETYPE_IID & " (IID)|*.IID|" & My.Resources.FILETYPE_SCD & " (SCD)|*.SCD|" & My.Resources.FILETYPE_MCB & " (MCL)|*.MCL|" & My.Resources.FILETYPE_CID & " (CID)|*.CID"
      Else
        Dlg.Filter = My.Resources.FILETYPE_IID & " (IID)|*.IID|" & My.Resources.FILETYPE_SCD & " (SCD)|*.SCD|" & My.Resources.FILETYPE_CID & " (CID)|*.CID"
      End If

      If (Dlg.ShowDialog(DirectCast(MyParentControl, IWin32Window)) = DialogResult.OK) Then
        If (String.IsNullOrEmpty(System.IO.Path.GetExtension(Dlg.FileName)) = True) Then
          FileName = Dlg.FileName & "." & Dlg.DefaultExt
        Else
          FileName = Dlg.FileName
        End If

        ' MCL files are not allowed for IEC 61850 edition 2
        If (System.IO.Path.GetExtension(FileName).ToUpperInvariant() = ".MCL") AndAlso (CDbl(My.Settings.IEC_Edition) = 2) Then
          cApplicationMessageBox.Show(My.Resources.ERROR_GOOSE_PICK_MCL_NOT_ALLOWED, MessageBoxButtons.OK, MessageBoxIcon.Error)
          FileName = String.Empty
        End If
      End If

    Catch ex As System.Security.SecurityException
      cApplicationMessageBox.Show(My.Resources.ERROR_INCORRECT_PRIVILEGES & ControlChars.NewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Information)
      FileName = String.Empty
    End Try

    Return FileName

  End Function

  ''' <summary>
  ''' Checks whether the FCDA element ends with a functional constraint reference (Eg: .ST)
  ''' </summary>
  Private Function FCDA_is_an_FC_reference(ByVal FCDA_Element As String) As Boolean

    ' A two-character suffix after the last dot is required, e.g. "Ind.ST" has length 6 with its
    ' last dot at index 3; only then are the known FC strings tried.
    If (FCDA_Element.LastIndexOf(".") = (FCDA_Element.Length - 3)) Then
      For Each FC As String In m_FCs
        If (FCDA_Element.EndsWith(FC)) Then
          Return True
        End If
      Next
    End If

    Return False

  End Function


  ''' <summary>
  ''' Returns 'effective' IED based on presence/absence of SCL_template, and whether it
  ''' is an ICD file or not
  ''' </summary>
  ''' <remarks>
  ''' If no template is present, an exact copy of the IED is returned in this function.
  ''' If a template is present, with an ICD file as one of the IEDs, the appropriate IED is returned
  ''' </remarks>
  Private Function Get_IED_details_based_on_SCL_template(ByVal Original_IED As SCLLib.cIEDIdentification, ByVal SCL_Template As String) As SCLLib.cIEDIdentification

    Dim IED As SCLLib.cIEDIdentification
    Dim ICDIED As SCLLib.cIEDIdentification() = Nothing
    Dim LocSCLLib As SCLLib.cSCL

    IED = CType(Original_IED.Clone(), SCLLib.cIEDIdentification)

    ' Without a template the copy of Original_IED is returned as is.
    If (String.IsNullOrEmpty(SCL_Template) = True) Then    ' No SCL template file
      Return IED     ' Just returns an idential copy of the input IED for processing
    End If

    ' SCL template check
    If (SCL_Template.EndsWith("ICD") = True) Then        ' Is ICD file?
      LocSCLLib = New SCLLib.cSCL(SCL_Template)
      ICDIED = LocSCLLib.GenerateIEDSummary()   ' Get a new list of ICD_IEDs which can be used in the system.
      ' An ICD file without IEDs keeps the copy of Original_IED.
      If (ICDIED.Length > 0) Then         ' Use the first entry as the source IED for the GCB params
        IED = CType(ICDIED(0).Clone(), SCLLib.cIEDIdentification)
      End If

    End If

    Return IED    ' Make a copy of the IED as per the input parameter SCl, and pass it for actual config.
  End Function

  ''' <summary>
  ''' Calculates  dataset size for GOOSE messages
  ''' </summary>
  ''' <remarks>
  ''' Since the verification function does not permit alteration of user data, the dataset size function was unsuitable.
  ''' Hence calculate_dataset_size_for_GOOSE function was added
  ''' </remarks>
  Private Function Calculate_dataset_size_for_GOOSE(ByVal Dataset_ref As String, Optional ByRef pSize_in_bytes As Integer = 0) As Integer

    Dim L_nResult As Integer = 0
    Dim Val As Integer
    Dim Validation As cMCLValidation

    ' Further validation is done based on the dataset 'identification'
    Validation = New cMCLValidation()
    Val = Validation.Calculate_dataset_size_for_GOOSE(m_IED, m_Source_SCL_filename, Me.m_MCLDataScratchPad, Dataset_ref, L_nResult)

    ' The size is handed back through pSize_in_bytes while the return value is the validation
    ' result.
    pSize_in_bytes = L_nResult
    Return Val

  End Function

  ''' <summary>
  ''' Assigns the help keyword to all (child) controls which do not have a help keyword yet.
  ''' </summary>
  Private Sub Register_controls_help_keyword(ByRef Parent As Object, ByVal HelpKeyword As String)

    Dim curControl As Control

    For Each curControl In CType(Parent, IEnumerable)

      ' Controls that already have a keyword keep it; their children are still visited.
      If (String.IsNullOrEmpty(Me.MyHelpProvider.GetHelpKeyword(curControl)) = True) Then
        'This will likely remove any duplicates. Assumes that any control already having a
        Me.MyHelpProvider.SetHelpKeyword(curControl, HelpKeyword)

        Me.MyHelpProvider.SetHelpNavigator(curControl, HelpNavigator.Topic)
      End If

      If (curControl.Controls.Count > 0) Then
        ' Parent must enumerate Control items, as a ControlCollection does, or the loop cast
        ' fails.
        Register_controls_help_keyword((curControl).Controls, HelpKeyword)
      End If
    Next

  End Sub

  Private Sub Register_help_provider_for_cfg_pages()

    For Each Panel As gPanelManager.Controls.gManagedPanel In _PanelManager.ManagedPanels

      Dim Help_Keyword As String

      Help_Keyword = MyHelpProvider.GetHelpKeyword(Panel)
      ' Panels without a help keyword leave their controls untouched.
      If (String.IsNullOrEmpty(Help_Keyword) = False) Then
        Register_controls_help_keyword((Panel).Controls, Help_Keyword)
      End If
    Next

  End Sub

  Private Sub Assign_unmapped_ExternalBinding(ByRef Node As TreeNode, ByVal DestObjRef As String, _
                                              ByVal AutoSelect As Boolean)

    Dim ParentNode As TreeNode
    Dim FoundMatch As Boolean = False
    Dim MCLPath As String
    Dim GSE_Browser_Node As TreeNode

    ' The parent is taken before the node is removed, because Node.Parent no longer points at it
    ' after the removal further down.
    ParentNode = Node.Parent

    ' Only the first unmapped signal whose SrcPath equals the node text is moved; the loop stops
    ' after it.
    For Each Unmapped_signal As cSignal In m_MCLDataScratchPad.ExternalBinding.Unmapped_signals
      If (Node.Text.Equals(Unmapped_signal.SrcPath) = True) Then

        ' A destination must already be selected in the assignment combo box, since its
        ' SelectedItem is read without a check.
        MCLPath = Me.txtGSEUnmapped_LD.Text & "\" & Me.cmbGSEUnmapped_assignment.SelectedItem.ToString
        ' Copied into the mapped bindings before being deleted from the unmapped list, so the
        ' signal is never in neither list.
        UpdateScratchPad_ExternalBinding_Copy(MCLPath, Unmapped_signal)
        DeleteScratchPad_UnmappedExternalBinding(Unmapped_signal.SrcPath)

        GSE_Browser_Node = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_SUBSCRIBE, True)
        If (AutoSelect = True) Then
          Find_and_select_MCL_TreeNode(GSE_Browser_Node, MCLPath, FoundMatch)
        End If
        ParentNode.Nodes.Remove(Node)
        ' Once the last unmapped signal is assigned, the whole 'Unmapped' group leaves the tree
        ' and the GOOSE subscribe page falls back to the summary panel.
        If (ParentNode.Nodes.Count = 0) Then  ' Finally remove the 'Unmapped' nodes
          tvPages.Nodes.Remove(ParentNode)
          GSE_Browser_Node.Tag = gmpGOOSESubscribe_Summary
        End If
        Exit For
      End If
    Next

  End Sub

  ''' <summary>
  ''' This function resets the publish parameters of the GoCB in the MCL
  ''' </summary>
  Private Sub ClearPublisherGoCB(ByVal GoCBRef As String, _
                                 Optional ByVal bGcb1DsCheck As Boolean = False)

    Dim objService As cService
    Dim varService As cService
    Dim bContinue As Boolean
    Dim PreConfDs As String

    ' Strips the display marker " (*)" from the end of the reference so it can match the stored
    ' GCBName.
    GoCBRef = ReplaceLastOccurrence(GoCBRef, PB_GOOSE_PUBLISHING_DISTINCT, "")

    objService = Nothing
    For Each varService In m_MCLDataScratchPad.Publishing.Services
      If (String.Equals(varService.GCBName, GoCBRef) = True) Then
        objService = varService
        Exit For
      End If
    Next

    ' An unknown GoCB reference leaves the scratch pad unchanged.
    If (objService Is Nothing) Then
      Exit Sub
    End If


    With objService
      ' A new cService only supplies the default values the GoCB is reset to.
      Dim tmp As New cService

      If (bGcb1DsCheck = True) Then
        'For IEC 61850 ed 2 the user needs to choose the a new dataset.
        If (m_MCLDataScratchPad.IEC_Ed <> SCLLib.IEC_Edition.Edition_1) AndAlso (m_IsP40 = True) Then

          PreConfDs = m_MCLDataScratchPad.IEDDetails.IEDName & "System/LLN0$HighPerformGOOSE"

          ' Only gcb01 still using the preconfigured high performance dataset asks first;
          ' answering No leaves the whole GoCB unchanged.
          If ((.OriName = "gcb01") AndAlso (.DataSet = PreConfDs)) Then
            bContinue = (cApplicationMessageBox.Show(My.Resources.WARNING_PRE_CONF_DATASET_REF_CHANGE & ControlChars.NewLine & _
              My.Resources.MSGBOX_WISH_TO_CONTINUE, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No)
            If (bContinue) Then
              Exit Sub
            End If
          End If
        End If
      End If

      .AppID = tmp.AppID
      .ConfRev = tmp.ConfRev

      ' The GoID is rebuilt rather than reset, e.g. IEDName "IED1" and block "gcb01" give
      ' "IED1System/LLN0$GO$gcb01".
      .GoID = m_MCLDataScratchPad.IEDDetails.IEDName & "System/LLN0$GO$" & .ControlBlock_Name

      .MACAddress = tmp.MACAddress

      .Increment = tmp.Increment
      ' The times are replaced only when already set, so a GoCB without them stays without them.
      If (.MaxTime.HasValue = True) Then
        .MaxTime = New UInt32?(1UI)
      End If
      If (.MinTime.HasValue = True) Then
        .MinTime = New UInt32?(10UI)
      End If
      .VLANIdentifier = tmp.VLANIdentifier
      .VLANPriority = tmp.VLANPriority
      .Type = tmp.Type

      ' The second set of address values is reset only for rejuvenated data.
      If (m_MCLDataScratchPad.IsRejuvenated() = True) Then
        .MACAddress2 = tmp.MACAddress2

        .AppID2 = tmp.AppID2
        .VLANIdentifier2 = tmp.VLANIdentifier2
        .VLANPriority2 = tmp.VLANPriority2

      End If

      ' With fixed datasets the GoCB keeps its dataset reference.
      If (m_MCLDataScratchPad.Publishing.Configurable_datasets = True) Then
        .DataSet = tmp.DataSet

      End If

      .bPublishIx1 = False
      .bPublishIx2 = False

    End With
  End Sub

  Private Function GetDataSet() As cDataset
    For Each ds As cDataset In m_MCLDataScratchPad.Dataset.Definitions
      ' Matches on both the dataset name and its SCL location taken from the text boxes; Nothing
      ' when no dataset matches.
      If (ds.Name.Equals(Me.txtDatSet_Name.Text) = True _
      AndAlso ds.SCL_Dataset_Location.Equals(Me.txtDatset_Location.Text) = True) Then
        Return ds
      End If
    Next
    Return Nothing
  End Function

  Private Function GetDataSet(ByVal sclName As String) As cDataset
    For Each ds As cDataset In m_MCLDataScratchPad.Dataset.Definitions
      If (ds.SCL_Name.Equals(sclName) = True) Then
        Return ds
      End If
    Next
    Return Nothing
  End Function

  Private Function GetDataSetAttrCount() As UInteger
    Dim ds As cDataset = GetDataSet()

    Dim DsAttrCnt As UInteger = 0

    ' Without a matching dataset the count is 0.
    If (ds Is Nothing = False) Then
      DsAttrCnt = ds.nAttrCount
    End If

    Return DsAttrCnt
  End Function

  Public Function IsBlockChangeMarker() As Boolean
    Return m_BlockChangeMarker
  End Function

  ''' <summary>
  ''' Encodes the MCL data into the SCL output file and transforms it into the public format
  ''' </summary>
  ''' <returns>True if the export succeeded</returns>
  Private Function SCLExportHelper(ByVal MCLData As cMCLData, ByVal OutputFile As String) As Boolean

    Dim bResult As Boolean = False
    Dim FilteredData As New cMCLData()

    ' Only the edition 2 filtered copy is encoded; MCLData itself is not passed to the wrapper.
    Call New cMCLFilter().FilterMCLDataEd2(MCLData, FilteredData)

    Dim SCLWrapper As New CIDLib.SCL_DATA_MODEL.cSCLMCLWrapper(FilteredData, m_IED.Filename, OutputFile)
    ' The form's status handler is attached only while encoding runs and detached right after.
    AddHandler SCLWrapper.StatusMessage, AddressOf MyParentControl.UpdatePrimaryStatus

    Dim SchemaVersion As String = My.Settings.SCL_SchemaVersion
    bResult = SCLWrapper.EncodeMCLIntoSCL(SchemaVersion)

    RemoveHandler SCLWrapper.StatusMessage, AddressOf MyParentControl.UpdatePrimaryStatus

    Dim PublicFile As String = String.Empty
    Dim bTransformed As Boolean = False
    Dim ErrorMsg As String = String.Empty

    Try
      Dim Device As CommonsLib.Common.DeviceType = CommonsLib.Common.DeviceType.P40
      ' Any editor that is not P30 is transformed as a P40 device.
      If (m_IsP30 = True) Then
        Device = CommonsLib.Common.DeviceType.P30
      End If
      ' The transformation runs even when encoding reported failure.
      bTransformed = CommonsLib.SclMngWrapper.SclMngTransformer.ToPublic(OutputFile, PublicFile, Nothing, Device)

    Catch ex As CommonsLib.SclMngWrapper.SclMngTransfromerException
      Try
        ' A failed transformation deletes the exported file, so no internal-format file is left
        ' behind; a failed delete is ignored.
        System.IO.File.Delete(OutputFile)
      Catch exDelete As Exception
      End Try

      ErrorMsg = My.Resources.SclFileTransformationFailed & "." & ControlChars.NewLine & My.Resources.ERROR_OPERATION_TERMINATED
      ' The error is always added to ErrorMsgs, so the list must exist even when no message box is
      ' shown.
      ErrorMsgs.Add(ErrorMsg)
      If (ShowMsgs = True) Then
        cApplicationMessageBox.Show(ErrorMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End If
      Return False

    Catch ex As Exception
      Try
        System.IO.File.Delete(OutputFile)
      Catch exDelete As Exception
      End Try

      Trace.WriteLine(String.Format("SclMngTransformer.ToInternal() failed. Exception occured: {0}", ex.ToString()))
      ErrorMsg = My.Resources.PreparingFileToSclTransformationFailed & "." & ControlChars.NewLine & My.Resources.ERROR_OPERATION_TERMINATED
      ErrorMsgs.Add(ErrorMsg)
      If (ShowMsgs = True) Then
        cApplicationMessageBox.Show(ErrorMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End If
      Return False
    End Try

    If (bTransformed = True) Then
      ' The public file replaces the exported file, and then the public file's whole directory is
      ' deleted, so nothing else may be kept in it.
      System.IO.File.Delete(OutputFile)
      System.IO.File.Copy(PublicFile, OutputFile)
      System.IO.Directory.Delete(System.IO.Path.GetDirectoryName(PublicFile), True)
    End If

    ' The return value and the messages follow the encoding result only.
    If (bResult = True) Then
      If (ShowMsgs = True) Then
        cApplicationMessageBox.Show(My.Resources.MSGBOX_EXPORT_CONF_SUCCESS, MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    ElseIf (ShowMsgs = True) Then
      cApplicationMessageBox.Show(My.Resources.MSGBOX_EXPORT_CONF_FAILURE, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End If

    Return bResult

  End Function

  Private Sub NewFileSaved(ByVal SavedFileName As String) Handles m_Save.NewFileSaved
    ' Both names are kept in step so later exports use the newly saved file as the IED source.
    m_Source_SCL_filename = SavedFileName
    m_IED.Filename = SavedFileName
  End Sub

  Private Sub frmMCLEditor_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    ' Changes made internally while loading are shown as unsaved changes once the form appears,
    ' and the flag is cleared so this happens only once.
    If (Not IsNothing(m_MCLDataScratchPad)) AndAlso (m_MCLDataScratchPad.IsInternallyModified() = True) Then
      SetDataChangeMarkerState(True)
      m_MCLDataScratchPad.SetInternallyModified(False)
    End If
  End Sub

  Public Sub RefreshManualEditMode()
    ' Manual edit mode is rebuilt only when it is already active.
    If (In_Manual_edit_mode() = True) Then
      tbrToolBar_EnterManualMode_Click(Nothing, New System.EventArgs())
    End If
  End Sub

  Private Class cTimeServer
    Private m_Details As cSNTPServer

    Public Sub New(ByVal IEDName As String, ByVal APName As String, ByVal SubnetName As String, ByVal ServerIP As String)
      m_Details = New cSNTPServer()
      m_Details.IEDName = IEDName
      m_Details.APName = APName
      m_Details.SubNetwork = SubnetName
      ' An empty or missing IP leaves the cSNTPServer's own IP address value in place.
      If (String.IsNullOrEmpty(ServerIP) = False) Then
        m_Details.IPAddress = ServerIP
      End If
    End Sub

    Public ReadOnly Property IEDName() As String
      Get
        Return m_Details.IEDName
      End Get
    End Property

    Public ReadOnly Property APName() As String
      Get
        Return m_Details.APName
      End Get
    End Property

    Public ReadOnly Property SubnetName() As String
      Get
        Return m_Details.SubNetwork
      End Get
    End Property

    Public ReadOnly Property IPAddress() As String
      Get
        Return m_Details.IPAddress
      End Get
    End Property

    ''' <summary>
    ''' The IED name is what lists show for a time server.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return m_Details.IEDName
    End Function
  End Class

  Private Class PhysicalInterfaceData
    Public IpAddress As String
    Public SubnetMask As String
    Public Gateway As String
  End Class

  Public Delegate Function DCheckGoCBConf(ByVal Service As cService, ByVal IEDName As String) As cMCLFilter.GoCBConf
  Private Delegate Sub DUpdateQualAttr(ByRef QualAttr As UInteger)
  Private Delegate Function IsMixedEqualDelegate(ByVal first As PhysicalInterfaceData, ByVal second As VLANControl) As Boolean
  Private Delegate Function IsPhysicalInterfaceEqualDelegate(ByVal first As PhysicalInterfaceData, ByVal second As PhysicalInterfaceData) As Boolean
  Private Delegate Function IsVLANEqualDelegate(ByVal first As VLANControl, ByVal second As VLANControl) As Boolean
  Private Delegate Sub dUpdateSummary(ByRef Node As TreeNode)

#End Region ' Partial Public class
End Class

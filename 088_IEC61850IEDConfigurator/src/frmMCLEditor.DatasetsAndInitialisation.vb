Imports IEC61850_IED_Configurator.ApplicationMessageBox
Imports IEC61850_IED_Configurator.ReadWriteHelper
Imports MCLLib
Imports MCLLib.cConfDefBase

Imports MCLLib.cConf_DA
Imports MCLLib.cConverter
Imports MCLLib.cMeas_DA
Imports MCLLib.cNSpace_DA
Imports MCLLib.cNSpace_Meas_Object
Imports MCLLib.cPage
Imports MCLLib.cAI_DA
Imports MCLLib.cAO_DA
Imports MCLLib.cDI_DA
Imports MCLLib.cDO_DA
Imports MCLLib.cVI_DA
Imports MCLLib.cBitPosition
Imports MCLLib.cVO_DA
Imports MCLLib.cColourMap
Imports SCLLib
Imports MCLLib.cMMS_Path

''' <summary>
''' The MCL editor
''' </summary>
''' <remarks>
''' General comments:
'''    If the dataset doesn't exist within the scratchpad then the returned value of 
'''    Get_DatSet function is "Nothing". Therefore do not put "on the fly" dataset 
'''    deletion calls in the various selected node events of the tree view
'''    as these events are called during the Delete_dataset subroutine whilst
'''    attempting to populate datasets in the GUI; when these selected events
'''    are triggered the "on the fly" dataset deletion calls could wipe out 
'''    the datasets that are about to be populated into the scratchpad and therefore
'''    into the GUI
''' </remarks>
Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

#Region "Dataset Context menustrip region"

#Region "Dataset Deletion"
    ''' <summary>
    ''' Deletes the dataset specified within the treenode from the 
    ''' MCL Scratchpad whilst maintaining the integrity of the 
    ''' rest of the MCL. It also deletes the dataset within 
    ''' the report control block definitions or within the GOOSE PUBLISHING
    ''' section that references it
    ''' </summary>
    ''' <param name="Dataset_ref">The name of the dataset to be deleted</param>
    ''' <param name="suppressUserConfirmation">(optional)If this parameter is specified 
    '''as True, the user will not be prompted to confirm the deletion of the dataset.
    ''' This is essential when, for example, this method is called from the "IED/E-Setting MCL compare"  
    ''' "Update IED" method; see comment in UpdateCurrentMCLWithDiffs 
    ''' in cMCL_Utils.</param>
    ''' <returns>A Boolean value intimating that the dataset has been deleted</returns>
    ''' <remarks>This function enumerates all children of the treeview as it is unknown where the 
    ''' dataset may be. The treeview is created from the actual MCL data</remarks>
    Private Function Delete_dataset(ByVal Dataset_ref As String, Optional suppressUserConfirmation As Boolean = False) As Boolean
        ' This token in the resource message is replaced with the dataset reference. Without
        ' the token, the message is shown unchanged.
        Const WILDCARD_CHAR As String = "%DS%"

        Dim Confirmation_message As String
        Confirmation_message = My.Resources.MSGBOX_DELETE_DATASET & vbCrLf & _
                                vbCrLf & _
                                My.Resources.MSGBOX_WISH_TO_CONTINUE
        ' The MMS form of the name is what the control blocks are refreshed with below.
        ' Dataset_ref itself is used for the tree and the scratchpad.
        Dim DatasetName = Generate_MMS_Dataset_name(Dataset_ref)

        'Replaces the wildcard character in the confirmation message with the Dataset_ref parameter
        Confirmation_message = Replace(Confirmation_message, WILDCARD_CHAR, Dataset_ref)

        ' OrElse short-circuits, so no message box is shown when confirmation is suppressed.
        If suppressUserConfirmation OrElse _
            cApplicationMessageBox.Show(Confirmation_message, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            'User is sure of the dataset deletion
            Dim DatasetNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_DATASETS, True)
            Dim target_node = Find_Browser_treeview_Node(DatasetNode.Nodes, Dataset_ref, False) 'The node with text Dataset_ref

            ' The parent is captured before the removal, because a TreeNode's Parent is
            ' Nothing once it has left the tree.
            Dim targetParentNode = target_node.Parent

            'Finds the dataset matching Dataset_ref and deletes it. Also deletes it from within the report control block
            'definitions and within the GOOSE PUBLISHING section
            DeleteScratchPad_Dataset(Dataset_ref)

            'Remove the node containing the dataset
            tvPages.Nodes.Remove(target_node)

            'If the targetParentNode doesn't have any nodes underneath then delete the parent node
            If targetParentNode.Nodes.Count = 0 Then
                ' The parent is removed when the deleted dataset was its last child. This can
                ' be the datasets section node itself, if the dataset sat directly under it.
                targetParentNode.Remove()
            End If

            'Here we need to tell the RCB Dataset or GOOSE Publishing Dataset that the dataset that they are pointing to has been deleted
            Refresh_ControlBlock_Dataset_selection(DatasetName, String.Empty)

            ' True is returned only once the deletion has gone ahead, whether confirmed or
            ' suppressed.
            Return True
        Else
            'do nowt
            Return False
        End If
    End Function


#End Region

#Region "Dataset Create"
    ''' <summary>
    ''' Derives the dataset name and then creates a new dataset
    ''' </summary>
    ''' <param name="sender">The entity sending the message</param>
    ''' <param name="Location">The calculated location for the dataset</param>
    ''' <param name="Forced_name">The dataset name. This is optional</param>
    Private Sub Create_Dataset(ByVal sender As Object, _
                               ByVal Location As String, _
                               Optional Forced_name As String = "")
        ' IIf is an ordinary function, so Derive_dataset_name runs even when Forced_name is
        ' given. A forced name is used as given, without the Location prefix that the derived
        ' name carries.
        Dim Dataset_name As String = IIf(String.IsNullOrEmpty(Forced_name), Derive_dataset_name(Location), Forced_name)
        CreateScratchPad_Dataset(Dataset_name)

        Dim DatasetNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_DATASETS, True)

        ' Without a datasets section no node is added or selected, but the change is still
        ' flagged and the selected node is re-read.
        If DatasetNode Is Nothing = False Then
            'Initialises the dataset create node sub menu
            Initialise_Dataset_Create_node(DatasetNode, Location, Dataset_name)
            'Finds the newly created dataset node at the Location. Name of the created node will be the Dataset_name
            Find_and_select_MCL_TreeNode(DatasetNode, Dataset_name, False)
        End If

        'Flag the change
        Flag_data_changed(sender)

        'Forces recalculation of the FCDAs to guarantee reset dataset view
        Read_MCL_Component_data(tvPages.SelectedNode)
    End Sub

    ''' <summary>
    ''' This function derives the dataset name based upon the location selected
    ''' Private member variable m_MCLDataScratchPaD is NOT used directly to derive dataset names, instead like measuremen values which are
    ''' calculated based upon a unit multiplier value; the dataset name is also 
    ''' calculated based upon the location. If the user selects to create a dataset 
    ''' under "datasets" node, its name starts from "Dataset1" and so on
    ''' If it is created under one of the report control blocks, it is prefixed by
    ''' with "_Dataset1"/"_Dataset2" and so on. This scheme also applies to GOOSE
    ''' Publishing datasets
    ''' </summary>
    ''' <param name="Location">The location for the dataset</param>
    ''' <returns>The dataset name</returns>
    Private Function Derive_dataset_name(ByVal Location As String) As String
        'This pattern also applies to GOOSE subscription datasets. For every
        'dataset created on the fly, a counter is incremented by one
        Dim counter As Integer = 1
        Dim dataset_name As String = "Dataset" & counter.ToString
        Dim location_dataset_name As String = Location & "\" & dataset_name

        ' The first number the check reports as free is taken. A gap left by a deleted dataset
        ' is therefore filled before any higher number is used.
        While CheckScratchPad_Dataset_Name_exists(location_dataset_name, dataset_name)
            counter += 1
            dataset_name = "Dataset" & counter.ToString
            location_dataset_name = Location & "\" & dataset_name
        End While

        ' The result includes the Location prefix, e.g. Location & "\Dataset3" when numbers 1
        ' and 2 are taken.
        Derive_dataset_name = location_dataset_name
    End Function

#End Region

#End Region

#Region "Measurement DA Multipliers"
    ''' <summary>
    ''' m_MultiplierEnum and m_SIUnitEnum are module level variables holding the 
    ''' enumerations for all available pu base units, degree (phase-angle) 
    ''' and temp units.
    ''' m_MCLDataScratchPad holds all the base measurand (magnitude ONLY) limits for Measurement value attributes. 
    ''' These are in S.I. units.
    ''' When the user changes the multiplier the engineering limits are 
    ''' modified by the inverse exponent. To achieve this the user's multiplier selection
    ''' is used to adjust the base limits based upon the exponent change...
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Refresh_Measurement_range()
        If cmbMeas_Multiplier.SelectedItem IsNot Nothing AndAlso Not cmbMeas_Multiplier.SelectedItem.ToString.Equals(My.Resources.VALUE_NOT_CONFIGURABLE) Then
            numMeas_min.Units = String.Empty
            numMeas_max.Units = String.Empty

            Dim unit As String = String.Empty
            Dim numMeasExp As Integer = 0
            Dim numLastExp As Integer = 0

            If cmbMeas_Multiplier.Tag IsNot Nothing Then
                'i.e. a static CDC/DA has created the measurement DA
                Dim lEnumValues As cEnumValues = TryCast(cmbMeas_Multiplier.Tag, cEnumValues)
                Dim numExp As Integer = lEnumValues.GetOrdinal(cmbMeas_Multiplier.SelectedItem.ToString)
                'Adjust the multiplier sign
                numMeasExp = -numExp
                unit = lEnumValues.GetTag(numExp)

                'Needs to be subtracted from the unit multipler
                If String.IsNullOrEmpty(m_LastMultiplier) = False Then
                    'The last datset may have been unassigned or .... there may not exist one yet
                    numLastExp = lEnumValues.GetOrdinal(m_LastMultiplier)
                End If

            Else
                ' The item text is expected to have at least three space-separated tokens: an
                ' integer exponent first and the unit third. Any failure is swallowed. With
                ' too few tokens, unit stays empty and both exponents stay 0, so no rescale
                ' happens.
                Try
                    unit = cmbMeas_Multiplier.SelectedItem.ToString.Split(" "c)(2)  'i.e. e.g. kV, mW, A etc
                    'Adjust the multiplier sign
                    numMeasExp = -CInt(cmbMeas_Multiplier.SelectedItem.ToString.Split(" "c)(0))
                    'The ordinal of the multiplier
                    If String.IsNullOrEmpty(m_LastMultiplier) = False Then
                        'The last datset may have been unassigned or .... there may not exist one yet
                        numLastExp = CInt(m_LastMultiplier.Split(" "c)(0))
                    End If
                Catch
                End Try
            End If

            ' numMeasExp holds the negated new exponent and numLastExp the old one as it
            ' stands, so this is true only when the multiplier actually changed. When it is
            ' false, the units cleared above stay empty.
            If (numMeasExp <> -numLastExp) Then
                Dim numMin As Double = 0
                ReadNumberValue(numMeas_min, numMin, Nothing, True)
                Dim numMax As Double = 0
                ReadNumberValue(numMeas_max, numMax, Nothing, True)

                ' Both bounds are read from numMeas_min. This method always gives numMeas_min
                ' and numMeas_max the same Minimum and Maximum, so either control would serve.
                Dim numBase_Min As Double = numMeas_min.Minimum 'NB these are always scalled from the EngineeRING VALUES
                Dim numBase_max As Double = numMeas_min.Maximum

                'Must adjust numMin and numMax by factor 10^(m_LastMultiplier) to 
                'get back to base units and then finally to the actual multiplier
                numMin = numMin * 10 ^ numLastExp
                numMax = numMax * 10 ^ numLastExp
                ' The bounds go through the same two steps as the values, so values and limits
                ' always end up in the same unit.
                numBase_max = numBase_max * 10 ^ numLastExp
                numBase_Min = numBase_Min * 10 ^ numLastExp

                numMin = numMin * 10 ^ numMeasExp
                numMax = numMax * 10 ^ numMeasExp
                numBase_max = numBase_max * 10 ^ numMeasExp
                numBase_Min = numBase_Min * 10 ^ numMeasExp

                If tvPages.SelectedNode IsNot Nothing Then
                    'Need to find the scratchpad measandDA instance in question, so get its name first
                    Dim SclRefLookingFor = Get_MeasDA_SCL_Ref(tvPages.SelectedNode)
                    Dim ScratchMeasDA As cMeas_object = Nothing
                    Dim Found As Boolean = False
                    For Each Meas_element As cMeas_object In m_MCLDataScratchPad.Measurements.Definitions
                        ' The match is an exact comparison against the path built from the
                        ' tree. If nothing matches, the scratchpad limits are left unchanged,
                        ' but the display bounds are still updated.
                        If Meas_element.SCL_Name.Equals(SclRefLookingFor) Then
                            ScratchMeasDA = Meas_element
                            Found = True
                            Exit For
                        End If
                    Next
                    If Found Then
                        'Must update scratchpad base limits
                        ScratchMeasDA.min_limit = numBase_Min
                        ScratchMeasDA.max_limit = numBase_max
                    End If

                End If


                numMeas_min.Minimum = EnsureDecimalValueWithinBoundaries(numBase_Min)
                numMeas_max.Minimum = EnsureDecimalValueWithinBoundaries(numBase_Min)
                numMeas_min.Maximum = EnsureDecimalValueWithinBoundaries(numBase_max)
                numMeas_max.Maximum = EnsureDecimalValueWithinBoundaries(numBase_max)
                numMeas_min.Units = unit
                numMeas_max.Units = unit
                WriteNumberValue(numMeas_min, numMin, Nothing)
                WriteNumberValue(numMeas_max, numMax, Nothing)
            End If

        End If
    End Sub

    Private Function EnsureDecimalValueWithinBoundaries(ByVal value As Double) As Decimal

        ' Converting a Double outside the Decimal range raises OverflowException. Such values
        ' are clamped instead, e.g. 1e30 becomes Decimal.MaxValue, about 7.9e28.
        If value < Decimal.MinValue Then
            Return Decimal.MinValue
        End If
        If value > Decimal.MaxValue Then
            Return Decimal.MaxValue
        End If
        Return value
    End Function

    Private Function Get_MeasDA_SCL_Ref(ByRef Node As TreeNode) As String
        'Need to work up the nodes until we get to the Measurements root node or equivalent 
        'The nodes directly underneath the root would be instances of namespace linked templates
        'I.e. an MMXU etc if CDs are being used. The remainder are the template
        'instance objects e.g. PhV., A., W. etc.
        'Root names are derived from the resource files for the GUI
        Dim ScratchRefString As String = Node.Text
        Dim ParentNode As TreeNode = Node.Parent
        Dim Delimiter As String
        If ParentNode IsNot Nothing Then
            ' A node at the root, or directly under it, returns just its own text. The root
            ' node's text is never added to the reference.
            If ParentNode.Parent IsNot Nothing Then
                While Not (ParentNode.Text.Equals(My.Resources.SECTION_MEASUREMENTS))
                    Delimiter = "."
                    If ParentNode.Parent.Text.Equals(My.Resources.SECTION_MEASUREMENTS) Then
                        Delimiter = "\"
                    End If
                    ScratchRefString = ParentNode.Text & Delimiter & ScratchRefString
                    ParentNode = ParentNode.Parent
                    If ParentNode Is Nothing Then
                        Exit While
                    End If
                    If ParentNode.Parent Is Nothing Then
                        'We have reached the root so quit
                        Exit While
                    End If
                End While
            End If
        End If
        Get_MeasDA_SCL_Ref = ScratchRefString
    End Function

#End Region

#Region "Initialise GUI"
    ''' <summary>
    ''' These are two-letter functional constraint codes, kept in alphabetical order.
    ''' </summary>
    Private m_FCs() As String = {"BR", _
                            "CF", _
                            "CO", _
                            "DC", _
                            "EX", _
                            "GO", _
                            "GS", _
                            "LG", _
                            "MS", _
                            "MX", _
                            "RP", _
                            "SE", _
                            "SG", _
                            "SP", _
                            "ST", _
                            "SV", _
                            "US", _
                            "XX"}

#End Region

    ''' <summary>
    ''' The constructor
    ''' </summary>
    ''' <param name="MCLObject">The module level instantiation of the MCL data is cloned
    ''' i.e. the original MCL loaded from disk. The GUI always modifies a
    ''' copy; this means that the original is available for reference purposes</param>
    ''' <param name="IED">Specifies the ied identity and the file name of the MCL file</param>
    ''' <param name="FormTitleType">Specifies the type of form title to compile</param>
    ''' <param name="MergeWithTemplate">Specifies whether the MCL is to be merged with the template</param>
    Public Sub New(ByVal MCLObject As cMCLData, _
                   ByVal IED As cIEDIdentification, _
                   ByVal FormTitleType As cFormTitles.MyFormType, _
                   ByVal MergeWithTemplate As Boolean)
        InitializeComponent()

        ' The SplitContainer raises an exception unless SplitterDistance (280) leaves at least
        ' Panel1MinSize in the first panel and 480 in the second.
        MCLSplitContainer.Panel1MinSize = Maximum_dataset_size
        MCLSplitContainer.Panel2MinSize = 480
        MCLSplitContainer.SplitterDistance = 280

        ' The form edits only the clone. The set calls below carry the source's
        ' internal-modification flag and LN settings across to it explicitly.
        m_MCLDataScratchPad = MCLObject.Clone
        m_MCLDataScratchPad.SetInternallyModified(MCLObject.IsInternallyModified()) 'Saves the status of internal modification during clone process
        m_MCLDataScratchPad.SetVirtualInputsLN(MCLObject.GetVirtualInputsLN())
        m_MCLDataScratchPad.SetUnqCtrlLN(MCLObject.GetUnqCtrlLN())
        m_MCLDataScratchPad.SetAnalogInputsLN(MCLObject.GetAnalogInputsLN())

        ' The copy goes index by index. The clone's mapped signals must be in the same order
        ' as the source's and no more numerous.
        For idx = 0 To m_MCLDataScratchPad.ExternalBinding.Mapped_signals.Length() - 1
            m_MCLDataScratchPad.ExternalBinding.Mapped_signals(idx).SrcLDInst = MCLObject.ExternalBinding.Mapped_signals(idx).SrcLDInst
        Next
        ' This reads m_MCLDataScratchPad, so it must come after the clone is assigned.
        RejuvBasedInitControls()
        m_Source_IED_Name = IED.IEDName

        m_IED = IED.Clone

        ' Like matches "?" to any one character and "*" to any run of characters. Only the
        ' first matching branch applies.
        If m_IED.IEDType Like "P?4*" Then
            'Enhancement 5
            m_IsP40 = True
            ' The single-client flag is taken from the first report control block only. It
            ' keeps its default when there are none.
            If m_MCLDataScratchPad.ReportControlBlock.Definitions.Length > 0 Then
                m_bSingleClient = m_MCLDataScratchPad.ReportControlBlock.Definitions(0).bSingleClient
            End If
            Me.lblEthernet2.Text &= String.Format(" ({0})", My.Resources.IfFitted)
        ElseIf (m_IED.IEDType Like "P?3*" Or m_IED.IEDType Like "PX ?3*") Then
            'Enhancement 4
            m_IsP30 = True

            ' {0} and {2} are resource texts and {1} is a line break.
            lblEthernetTooltip.SetToolTip(lblEthernet, String.Format("{0}.{1}{2}:{1}{1}One ETH port     - ETH C{1}Two ETH ports    - ETH A{1}Three ETH ports - ETH A+B", My.Resources.Interface1CanBeUsedToConfigure, Environment.NewLine, My.Resources.PleaseSeeDetailsBelow))
            lblEthernetTooltip.SetToolTip(lblEthernet2, String.Format("{0}.{1}{2}:{1}{1}One ETH port     - N/A{1}Two ETH ports   - ETH C{1}Three ETH ports - ETH C", My.Resources.Interface2CanBeUsedToConfigure, Environment.NewLine, My.Resources.PleaseSeeDetailsBelow))

        Else
            Me.lblEthernet2.Text &= String.Format(" ({0})", My.Resources.IfFitted)
        End If

        ' This reads m_IED for the IED name length, so it must come after m_IED is assigned.
        EditionSpecificInitControls()


        m_FormTitleType = FormTitleType
        m_MergeWithTemplate = MergeWithTemplate

        m_ToolTip.UseFading = True
        m_ToolTip.UseGradientBackground = True
        ' 8000 ms is 8 seconds.
        m_ToolTip.DisplayTime = 8000 'In milliseconds
        m_ToolTip.Placement = gPopup.gPopup.enumPlacement.BottomRight

        Configure_engineer_mode()

        Me.Visible = False 'This is because some tools within the tool bar are non-active

        MyHelpProvider.HelpNamespace = Application.StartupPath & My.Resources.HelpFile

        cglReports.SetDatasetContextMenuStrip(ctxCBDatset)
        SetDataChangedDelegate(AddressOf SetDataChangeMarkerState)
    End Sub

    ''' <summary>
    ''' The constructor
    ''' </summary>
    ''' <param name="MCLObject">The MCL data to be edited</param>
    ''' <param name="IED">Specifies the ied identity and the file name of the MCL file</param>
    ''' <param name="FormTitleType">Specifies the type of form title to compile</param>
    ''' <param name="MergeWithTemplate">Specifies whether the MCL is to be merged with the template</param>
    ''' <param name="Associated_SCL_Schema">Specifies the associated SCL schema version</param>
    ''' <param name="AssocSchemaErr">Specifies the associated schema error</param>
    Public Sub New(ByVal MCLObject As cMCLData, _
                   ByVal IED As cIEDIdentification, _
                   ByVal FormTitleType As cFormTitles.MyFormType, _
                   ByVal MergeWithTemplate As Boolean, _
                   ByVal Associated_SCL_Schema As String, _
                   ByVal AssocSchemaErr As String)

        'Here we make a call to the constructor with the signature above
        Me.New(MCLObject, IED, FormTitleType, MergeWithTemplate)

        ' Supplying the schema version here means PerformPreProcessing skips its own lookup,
        ' which only runs while m_SCL_Schema_ver is empty.
        m_SCL_Schema_ver = Associated_SCL_Schema
        m_SchemaErr = AssocSchemaErr

    End Sub


    ''' <summary>
    ''' Performs the processing required before the editor is shown
    ''' </summary>
    ''' <returns>true if called without errors</returns>
    ''' <remarks></remarks>
    Public Function PerformPreProcessing() As Boolean
        Dim FileExtension As String

        tbrToolBar.AllowMerge = True
        mnuMain.AllowMerge = True

        Me.Text = (New cFormTitles(m_IED)).CompileFormTitle(m_FormTitleType)
        MyParentControl.UpdatePrimaryStatus(My.Resources.STATUS_OPENING_MCL_EDITOR)

        'We use the extension to determine exactly what form the linked file will take.

        FileExtension = IO.Path.GetExtension(m_IED.Filename).ToUpperInvariant

        If Not String.Equals(FileExtension, ".MCL") Then
            'The ICD file is used as a secondary datasource for datasets
            m_Source_SCL_filename = m_IED.Filename

            ' Edition 1 links only .ICD files directly. Edition 2 also accepts .CID and .IID,
            ' and for .SCD it looks the file up by the IED's UniqueID.
            If String.Equals(FileExtension, ".ICD") Or (My.Settings.IEC_Edition = 2 And (String.Equals(FileExtension, ".CID") Or String.Equals(FileExtension, ".IID"))) Then
                m_Associated_ICD_file = m_IED.Filename
            ElseIf My.Settings.IEC_Edition = 2 AndAlso String.Equals(FileExtension, ".SCD") Then
                m_Associated_ICD_file = Get_associated_ICD_Filename(String.Empty, m_MCLDataScratchPad.IEDDetails.UniqueID, False, False)
            End If
        End If

        'Then we need to apply the nominated template
        If My.Settings.IEC_Edition = 1 Then
            ' In edition 1 with a template merge, a True result here ends preprocessing with
            ' False. None of the setup below then runs.
            If (m_MergeWithTemplate AndAlso DetermineCapability() = True) Then
                Return False
            ElseIf (m_MergeWithTemplate = False AndAlso String.IsNullOrEmpty(m_Associated_ICD_file)) Then
                m_Associated_ICD_file = Get_associated_ICD_Filename(String.Empty, m_MCLDataScratchPad.IEDDetails.UniqueID, False, False)
            End If

            If m_IED.IEDType Like "P?3*" Or m_IED.IEDType Like "PX ?3*" Then
                'Enhancement 4
                m_IsP30 = True
            End If
        End If

        If String.IsNullOrEmpty(m_SCL_Schema_ver) Then
            m_SCL_Schema_ver = Get_SCL_Schema_Version(m_Associated_ICD_file, m_SchemaErr)
        End If

        Initialise()

        Configure_for_MCL_Version(m_MCLDataScratchPad.Version)

        FileExtension = IO.Path.GetExtension(m_IED.Filename).ToUpperInvariant

        If (String.Equals(FileExtension, ".MCL") And m_FormTitleType = cFormTitles.MyFormType.MCLEDITOR_MCB_DISK) _
            Or (String.Equals(FileExtension, ".CID") And m_FormTitleType = cFormTitles.MyFormType.MCLEDITOR_CID) Then
            ' The saved filename is set only when the file type matches the form title type.
            ' Otherwise it stays unset.
            m_SavedFilename = m_IED.Filename
        End If
        'Can we download to the IED specified?
        Dim FeaturesSupported As New cIEDFeaturesSupported(m_IED)
        'Enhancement 3
        mnuMain_Device_Download.Visible = FeaturesSupported.DownloadSupported
        mnuMain_Device_Validate.Visible = FeaturesSupported.ValidationSupported
        tbrToolBar_Download.Visible = FeaturesSupported.DownloadSupported
        tbrToolBar_Validate.Visible = FeaturesSupported.ValidationSupported

        ' The marker is cleared after setup so that initialisation does not count as a
        ' modification.
        SetDataChangeMarkerState(False)

        ' ICD files enter manual mode as soon as the editor opens.
        If String.Equals(IO.Path.GetExtension(m_IED.Filename).ToUpperInvariant, ".ICD") Then
            tbrToolBar_EnterManualMode.PerformClick()
        End If

        If My.Settings.IEC_Edition = 1 Then
            If String.IsNullOrEmpty(m_Associated_ICD_file) Then
                mnuMain_Tools_ExportConfigSCL.Enabled = False
                Export_IEDMenuStrip.Enabled = False
            End If
        End If

        RestoreDefaultLookAndFeel(True, True)

        RefreshOptions()

        m_BlockChangeMarker = False
        m_Init = False

        If (My.Settings.IEC_Edition = 2) Then
            If Not String.Equals(FileExtension, ".ICD") Then
                If m_MCLDataScratchPad.Publishing IsNot Nothing AndAlso m_MCLDataScratchPad.Publishing.Services IsNot Nothing Then

                    Dim lServiceChangeList As New List(Of String)
                    For Each service As cService In m_MCLDataScratchPad.Publishing.Services
                        If service.bPublishIx1 Then
                            ' This realigns the interface settings. When only interface 1
                            ' publishes, interface 2 takes its AppID, MAC, VLAN id and
                            ' priority. When interface 1 does not publish, interface 1 takes
                            ' interface 2's values, except on P30 types. When both publish,
                            ' nothing is changed.
                            If service.bPublishIx2 = False AndAlso (service.AppID <> service.AppID2 OrElse service.MACAddress <> service.MACAddress2 OrElse service.VLANIdentifier <> service.VLANIdentifier2 OrElse service.VLANPriority <> service.VLANPriority2) Then
                                lServiceChangeList.Add(service.GCBName)
                                service.AppID2 = service.AppID
                                service.MACAddress2 = service.MACAddress
                                service.VLANIdentifier2 = service.VLANIdentifier
                                service.VLANPriority2 = service.VLANPriority
                            End If

                        Else
                            If (service.AppID <> service.AppID2 OrElse service.MACAddress <> service.MACAddress2 OrElse service.VLANIdentifier <> service.VLANIdentifier2 OrElse service.VLANPriority <> service.VLANPriority2) Then
                                If m_IsP30 = False Then
                                    lServiceChangeList.Add(service.GCBName)
                                    service.AppID = service.AppID2
                                    service.MACAddress = service.MACAddress2
                                    service.VLANIdentifier = service.VLANIdentifier2
                                    service.VLANPriority = service.VLANPriority2
                                End If
                            End If
                        End If
                    Next

                    ' A nonzero count means at least one GOOSE control block was realigned.
                    ' The marker is set before the dialog so that the altered services show as
                    ' unsaved.
                    If lServiceChangeList.Count Then
                        Dim frm As New frmInterfaceOverrideMsg(Text, lServiceChangeList.ToArray)
                        SetDataChangeMarkerState(True)
                        frm.ShowDialog()
                    End If

                End If
            End If

        End If
        Return True
    End Function

    Public Sub ExecuteSave()
        mnuMain_File_Save.PerformClick()
    End Sub

    Public Sub ExecuteSaveConfig(ByVal filePath As String)
        mnuMain_File_Save.PerformClick()
    End Sub

    Public Function GetFormText() As String
        ' This strips the two-space-asterisk modification marker, so "Title  *" returns
        ' "Title".
        If Me.Text.EndsWith("  *") Then
            Dim modificationMarker As String = "  *"
            Return Me.Text.Remove(Me.Text.Length - modificationMarker.Length)
        Else
            Return Me.Text
        End If
    End Function
    ''' <summary>
    ''' Method to access the mcl file name
    ''' </summary>
    ''' <returns>The file name</returns>
    ''' <remarks></remarks>
    Public Function GetFileName() As String
        Return m_IED.Filename
    End Function

    Public Shared Function DecodeIPAddressAsUInt32(ByVal Address As String) As UInt32
        ' Exactly four dot-separated parts are needed. Fewer parts throw when the missing
        ' index is read.
        Dim OctetValue() As String = Address.Split("."c)
        Dim Decoded As UInt32

        Decoded = CLng(OctetValue(0)) << 24
        Decoded += CLng(OctetValue(1)) << 16
        Decoded += CLng(OctetValue(2)) << 8
        Decoded += OctetValue(3)

        Return Decoded

    End Function

    Public Function Expand_FC_Dataset_definition(ByVal FCDA_Ref As String) As String()

        ' An empty array, not Nothing, is returned when there is no associated ICD file.
        If String.IsNullOrEmpty(m_Associated_ICD_file) Then
            Return New String() {}
        ElseIf FCDA_is_an_FC_reference(FCDA_Ref) = False Then
            'This should not occur 
            Return New String() {FCDA_Ref}
        Else    'Is an FC reference to one or more data or attribute objects
            Dim frm As New frmDatasetPicker(m_Associated_ICD_file)

            If frm.PerformPreProcessing(m_IED.IEDName) Then
                Dim LDInst As String = FCDA_Ref.Split("."c)(0)
                Dim FC As String = FCDA_Ref.Split("."c)(1)
                frm.Expand_and_select_FC(LDInst, FC, FCDA_Ref)

                ' In edition 2 and later, the FC reference entry is replaced in the dataset's
                ' map by the entries it expands to. Keys already present are kept as they are,
                ' and none is added twice.
                If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then

                    Dim fcdaparent As MCLLib.cDataset = GetDataSet()
                    If fcdaparent IsNot Nothing Then
                        fcdaparent.FcdaToDAMapList.Remove(FCDA_Ref)
                        For Each fcda As String In frm.m_FcdaToDAMapList.Keys
                            If Not fcdaparent.FcdaToDAMapList.ContainsKey(fcda) Then
                                Dim instid As UInt32 = frm.m_FcdaToDAMapList(fcda)
                                fcdaparent.FcdaToDAMapList.Add(fcda, instid)
                            End If
                        Next
                    End If
                End If
            End If
            ' The picker's selection is returned even when its preprocessing fails.
            Return frm.SelectedItems
        End If
    End Function

    ''' <summary>
    ''' This function provides a method for external usage to retrieve 
    ''' the MCL scratchpad
    ''' </summary>
    ''' <returns>The MCL scratchpad which is filled by external form</returns>
    Public Function GetMCLScratchpad() As cMCLData
        Return m_MCLDataScratchPad
    End Function

    Public Sub RefreshOptions()
        If My.Settings.MCLEditor_Large_icons Then
            tvPages.ImageList = imgTabLarge
            tvPages.ItemHeight = 40
        Else
            tvPages.ImageList = imgTabs
            tvPages.ItemHeight = 24
        End If
    End Sub

    Private Sub EditionSpecificInitControls()
        If My.Settings.IEC_Edition = 1 Then
            'Configure versioning for dataset compliancy
            'Dataset

            cglReports.SwitchViewToEd1()

            lblPublishGName.Visible = False
            txtPublishGName.Visible = False

            lblExtRefSrcCbName.Visible = False
            txtExtRefSrcCbName.Visible = False

            ' Row 1 is collapsed. The group below is moved up and the box shortened by the
            ' last row's height to take up the space.
            TableLayoutPanel10.RowStyles(1).Height = 0
            Dim RowHeight As Single = TableLayoutPanel10.RowStyles(TableLayoutPanel10.RowStyles.Count - 1).Height

            GCollapsableGroupBox16.Location = New Size(GCollapsableGroupBox16.Location.X, CInt(GCollapsableGroupBox16.Location.Y - RowHeight))
            cgBoxExtRefSrcParams.Size = New Size(cgBoxExtRefSrcParams.Size.Width, CInt(cgBoxExtRefSrcParams.Size.Height - RowHeight))

            lblExtRefDataObjectIndex.Text = "Data Obj Index / Type:  "

            numExtRefElmIndex.Visible = False

            chkExtRef_AssignQuality.Text = "Quality Obj Index:"
            numExtRefQualElmIdx.Visible = False

            lblCtrlDataIdx.Text = "Data Obj Index:"
            numCtrlElmIndex.Visible = False

            TableLayoutPanel10.SetColumnSpan(numExtRefDataIndex, 2)

            TableLayoutPanel10.SetColumnSpan(numExtRefQualObjIdx, 2)

            TableLayoutPanel10.SetColumnSpan(numControls_DataIndex, 2)
        Else
            ToolStripSeparator7.Visible = False

            mnuMain_Tools_ExportConfigSCL.Text = My.Resources.EXPORT_CONFIG_ED2
            Export_IEDMenuStrip.Text = My.Resources.EXPORT_CONFIG_ED2

            lblMCL_Version.Text = "Revision"
            lblMCL_Version.Visible = True
            MCL_version_textbox.Visible = True


            FCDA_Count_ToolStripLabel.Tag = My.Resources.DATASET_ATTR_COUNT_LABEL
            FCDA_Count_ToolStripLabel.Text = My.Resources.DATASET_ATTR_COUNT_LABEL


            'Is there an associated source capability file must be present for this to succeed
            DatSetLocation_Button.Visible = False

            txtSubstationID.MaxLength = 28

            ' The IED name limit depends on the file, the IED name and the AP name.
            txtIEDName.MaxLength = cMCLValidation.GetIEDNameMaxLength(m_IED.Filename, m_IED.IEDName, m_IED.APName)
            txtDatSet_Name.MaxLength = 32

            txtPublishGoID.MaxLength = 129
            cmbPublishDataset.MaxLength = 129

            txtExtRefGoID.MaxLength = 129
            txtExtRefDataset.MaxLength = 129
            txtExtRefSrcCbName.MaxLength = 129

            lblPublishGName.Visible = True
            txtPublishGName.Visible = True

            'Configure versioning for dataset compliancy
            'Dataset
            cglReports.SwitchViewToEd2()

        End If

    End Sub

    Private Sub RejuvBasedInitControls()
        If m_MCLDataScratchPad.IsRejuvenated Then
            lblPubInterfaceEnb.Visible = True
            cmbPubInterfaceEnbInterface.Visible = True
            lblPubInterfaceEnb.Text = My.Resources.StationBusPublishing
        End If
    End Sub

#Region "Initialise"
    ''' <summary>
    ''' Initialise the ied, dataset, goose publishing, goose subscribing, svc, 
    ''' measurands and configurable data attributes and controls
    ''' </summary>
    Private Sub Initialise()
        ' IndexOfKey returns -1 when there is no "RELAY" image.
        Dim ImageIndex = tvPages.ImageList.Images.IndexOfKey("RELAY")

        Dim NewNode = New TreeNode(m_MCLDataScratchPad.IEDDetails.IEDName, ImageIndex, ImageIndex)
        'Each node when clicked on launches a section of the GUI NB the background colour should be set so
        'that full visibility is possible.
        NewNode.Tag = gmpValidation


        Initialise_IEDDetails(NewNode)
        Initialise_Ethernet(NewNode)
        Initialise_SNTP(NewNode)
        Initialise_Datasets(NewNode)
        Initialise_GOOSEPublishing(NewNode)
        Initialise_ExternalBinding(NewNode)

        Initialise_SMV_configuration(NewNode)
        Initialise_RCB_configuration(NewNode)

        Initialise_Controls_configuration(NewNode)

        Initialise_MeasDA(NewNode)
        Initialise_ConfDA(NewNode)

        ' The root is added only after every section has been built under it, and the browser
        ' state is configured after that.
        Me.tvPages.Nodes.Add(NewNode)
        Configure_Browser_state(tvPages.Nodes, True)
    End Sub

#End Region

End Class

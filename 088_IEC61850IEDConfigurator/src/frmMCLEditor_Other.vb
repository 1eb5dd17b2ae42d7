' Fills the editor's summary list views and sets which edit controls are enabled or visible from
' the MCL scratch-pad data held in m_MCLDataScratchPad. Each Update_*_Summary routine rebuilds one
' list from the selected browser tree node: at a section's root node every definition is listed,
' and on a child node only the definitions at that location are listed. The Configure_*_edit_mode
' routines work only in manual edit mode, which In_Manual_edit_mode reads from the toolbar. Under
' that rule, each control is enabled and tinted white or grey from the matching definition's
' Is_configurable flags and from the values now chosen in other controls. Version and
' engineer-mode checks decide which optional controls are shown at all.
Imports System.Windows.Forms
Imports System.IO

Imports SCLLib
Imports MCLLib
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lists every unmapped external signal by its source path with the unmapped marker, greyed
    ''' out; the node is not used to filter, so the whole unmapped set is shown.
    ''' </summary>
    Private Sub Update_ExtRef_Unmapped_Summary(ByRef Node As TreeNode, ByRef Report As ListView)
        Dim nImage As Integer = Get_Object_image_for_section(TV_PAGE_EXTREF_UNMAPPED)

        Report.Items.Clear()

        ' Unmapped signals have no destination or location, so there is no per-node match and no
        ' configured-state check as in Update_ExtRef_Summary.
        For Each Signal As cSignal In m_MCLDataScratchPad.ExternalBinding.Unmapped_signals
            Report.Items.Add(Signal.SrcPath & " " & My.Resources.VALUE_UNMAPPED, nImage).ForeColor = SystemColors.GrayText
        Next Signal

    End Sub

    ''' <summary>
    ''' Rebuilds Report from the mapped external signals whose binding type lies within
    ''' Binding_type, filtered by the selected node. Each row shows the destination path and a
    ''' status of fully configured (bold, normal colour), partially configured (normal colour) or
    ''' not configured (grey).
    ''' </summary>
    Private Sub Update_ExtRef_Summary( _
    ByRef Node As TreeNode, _
    ByVal Section_Title As String, _
    ByRef Report As ListView, _
    ByVal Binding_type As eBindingType _
    )
        Dim bMatched As Boolean

        Report.Items.Clear()

        Dim MCLFilter As New cMCLFilter
        Dim nImage As Integer

        ' The GOOSE-subscribe section image is used for every binding type this routine lists.
        nImage = Get_Object_image_for_section(My.Resources.SECTION_GOOSE_SUBSCRIBE)

        For Each Signal As cSignal In m_MCLDataScratchPad.ExternalBinding.Mapped_signals

            ' Bit-mask test: a signal matches when all of its own binding bits are set in the
            ' requested mask. If Binding_type is A Or B, a signal of type A matches, but a signal
            ' of type A Or C does not, because the And drops C and the result differs from the
            ' signal's type.
            If Signal.Binding_type = (Binding_type And Signal.Binding_type) Then

                bMatched = True

                ' At the section root node every matching signal is listed; below it only signals
                ' whose SCL logical-node location equals the node text are kept.
                If Not Node.Text.Equals(Section_Title) Then bMatched = Signal.SCL_LN_Location.Equals(Node.Text)

                If bMatched Then

                    Dim sXBStatus As String = My.Resources.VALUE_NOT_CONFIGURED
                    Dim ItemFont As Font = lvSNTPSummary.Font
                    Dim colour As Color = SystemColors.GrayText

                    ' Fully configured is tested first, so a signal that is both fully configured
                    ' and used gets the bold state rather than the partial one.
                    If MCLFilter.ExternalSignal_Fully_configured(Signal) Then
                        sXBStatus = My.Resources.VALUE_FULLY & " " & My.Resources.VALUE_CONFIGURED
                        ItemFont = New Font(Report.Font, FontStyle.Bold)
                        colour = SystemColors.WindowText
                    Else
                        If MCLFilter.ExternalSignal_Used(Signal) Then
                            sXBStatus = My.Resources.VALUE_PARTIALLY & " " & My.Resources.VALUE_CONFIGURED
                            colour = SystemColors.WindowText
                        End If
                    End If

                    Dim Item As ListViewItem = _
                    New ListViewItem(GetDestinationPath(Signal) & " " & sXBStatus, nImage)

                    Item.Font = ItemFont
                    Item.ForeColor = colour

                    Report.Items.Add(Item)
                End If
            End If
        Next Signal

    End Sub

    ''' <summary>
    ''' Rebuilds lvRCBSummary from the report control block definitions, using the same
    ''' root-or-location filter and the same three configured states as the external-reference
    ''' summary.
    ''' </summary>
    Private Sub Update_RCB_Summary(ByRef Node As TreeNode)
        Dim bMatched As Boolean

        lvRCBSummary.Items.Clear()

        Dim MCLFilter As New cMCLFilter
        Dim nImage As Integer

        nImage = Get_Object_image_for_section(My.Resources.SECTION_RCB)

        For Each RCB As cReport_Control_Block In m_MCLDataScratchPad.ReportControlBlock.Definitions
            bMatched = True
            ' Below the RCB section root, only blocks whose control-block location equals the
            ' selected node text are listed.
            If Not Node.Text.Equals(My.Resources.SECTION_RCB) Then bMatched = RCB.SCL_ControlBlock_Location.Equals(Node.Text)
            If bMatched Then

                Dim sConfig_status As String = My.Resources.VALUE_NOT_CONFIGURED
                Dim ItemFont As Font = lvSNTPSummary.Font
                Dim colour As Color = SystemColors.GrayText

                If MCLFilter.RCB_Fully_configured(RCB) Then
                    sConfig_status = My.Resources.VALUE_FULLY & " " & My.Resources.VALUE_CONFIGURED
                    ItemFont = New Font(lvSNTPSummary.Font, FontStyle.Bold)
                    colour = SystemColors.WindowText
                Else
                    If MCLFilter.RCB_Used(RCB) Then
                        sConfig_status = My.Resources.VALUE_PARTIALLY & " " & My.Resources.VALUE_CONFIGURED
                        colour = SystemColors.WindowText
                    End If
                End If

                Dim item As New ListViewItem(RCB.SCL_Name & " " & sConfig_status, nImage)
                item.Font = ItemFont
                item.ForeColor = colour

                lvRCBSummary.Items.Add(item)
            End If
        Next RCB

    End Sub

    ''' <summary>
    ''' The controls page shows two lists: the control objects, and the external signals bound for
    ''' uniqueness of control, both filtered by the same node against the controls section title.
    ''' </summary>
    Private Sub Update_Control_Summary(ByRef Node As TreeNode)
        Update_CtlObj_Summary(Node, My.Resources.SECTION_CONTROLS, lvCtlSummary_Objs)
        Update_ExtRef_Summary(Node, My.Resources.SECTION_CONTROLS, lvCtlSummary_OrdRun, eBindingType.UNIQUENESS_OF_CONTROL)
    End Sub

    ''' <summary>
    ''' The control-object page reuses the same routine with its own page title as the root, so that
    ''' page's root node lists all objects.
    ''' </summary>
    Private Sub Update_ControlObject_Summary(ByRef Node As TreeNode)
        Update_CtlObj_Summary(Node, TV_PAGE_CTL_OBJ, lvControlObjSummary)
    End Sub

    ''' <summary>
    ''' Lists the writable control objects as "name - model", filtered by node like the other
    ''' summaries. When the model has an enumeration, its tag text replaces the raw numeric value.
    ''' </summary>
    Private Sub Update_CtlObj_Summary( _
    ByRef Node As TreeNode, _
    ByVal Section_title As String, _
    ByRef Report As ListView _
    )
        Dim bMatched As Boolean
        Dim nImage As Integer

        Report.Items.Clear()

        nImage = Get_Object_image_for_section(TV_PAGE_CTL_OBJ)

        For Each ctlObj As cControl_object In m_MCLDataScratchPad.Control_objects.Definitions

            bMatched = True

            If Not Node.Text.Equals(Section_title) Then bMatched = ctlObj.SCL_Location.Equals(Node.Text)

            ' Read-only control objects are left out of the list even when their location matches.
            If bMatched AndAlso Not ctlObj.ReadOnly Then
                Dim Item As ListViewItem
                Dim sModel As String
                sModel = ctlObj.ctlModel.Value.ToString

                ' With an associated enum, the integer value is looked up as a tag; otherwise the
                ' value's own ToString is shown.
                If Not String.IsNullOrEmpty(ctlObj.ctlModel.Associated_enum) Then
                    sModel = ctlObj.ctlModel.Enum_definition.GetTag(CType(ctlObj.ctlModel.Value, Integer))
                End If

                ' Text from the first "(" on is cut off, along with the character just before it,
                ' which is taken to be a space. For example, "direct (1)" has "(" at index 7, so
                ' Substring(0, 6) gives "direct".
                If sModel.Contains("(") Then
                    sModel = sModel.Substring(0, sModel.IndexOf("(") - 1)
                End If

                Item = New ListViewItem(ctlObj.SCL_Name & " - " & sModel, nImage)

                Report.Items.Add(Item)
            End If

        Next ctlObj

    End Sub

    ''' <summary>
    ''' Rebuilds the dataset list as "name - count items", with the dataset's SCL name in each
    ''' item's Tag, and resets the dataset buttons to match.
    ''' </summary>
    Private Sub Update_Dataset_Summary(ByRef Node As TreeNode)

        lvDatasetSummary.Items.Clear()
        ' The list has just been rebuilt with nothing selected, so single delete starts disabled.
        DeleteDataset_Button.Enabled = False

        ' The dataset task group only appears on the datasets section root, not on a location
        ' node.
        cglDatasetSummary_Tasks.Visible = Node.Text.Equals(My.Resources.SECTION_DATASETS)

        Dim bMatched As Boolean
        Dim nImage As Integer
        nImage = Get_Object_image_for_section(My.Resources.SECTION_DATASETS)
        For Each DS As cDataset In m_MCLDataScratchPad.Dataset.Definitions

            bMatched = True

            If Not Node.Text.Equals(My.Resources.SECTION_DATASETS) Then bMatched = DS.SCL_Dataset_Location.Equals(Node.Text)

            If bMatched Then
                Dim Item As New ListViewItem(DS.SCL_Name & " - " & DS.FCDA_Elements.Length.ToString & " " & My.Resources.VALUE_ITEMS, nImage)
                Item.Tag = DS.SCL_Name
                lvDatasetSummary.Items.Add(Item)
            End If

        Next DS

        ' Delete-all needs at least one listed dataset and manual edit mode; after an empty
        ' refresh it stays disabled.
        DeleteAllDatasets_Button.Enabled = (lvDatasetSummary.Items.Count > 0) AndAlso In_Manual_edit_mode()

    End Sub

    ''' <summary>
    ''' Lists configurable data attributes that appear among the children of the selected node. Each
    ''' row shows the name, the type description and the value.
    ''' </summary>
    Private Sub Update_ConfDA_Summary(ByRef Node As TreeNode)
        Dim bMatched As Boolean
        Dim nImage As Integer
        nImage = Get_Object_image_for_section(My.Resources.SECTION_CONF_DA)

        lvConfDA_Summary.Items.Clear()
        For Each CDA As cConf_DA In m_MCLDataScratchPad.Configurable_DA.Definitions
            bMatched = True
            ' Inclusion depends on finding the attribute's SCL name under the node's child nodes,
            ' not on a location string.
            If Find_Browser_treeview_Node(Node.Nodes, CDA.SCL_Name, False) Is Nothing Then bMatched = False
            If bMatched Then
                Dim sDA_type As String
                Dim sValue As String
                sDA_type = Get_enum_description_from_attr(CDA.Datatype)
                sValue = CDA.Value.ToString
                ' An ENUM value is turned into its enumeration text only when it has an associated
                ' enum and an ICD file is set. In that case the ICD file is loaded again for each
                ' such attribute, and the enum name is appended to the type label. Otherwise the
                ' raw value is shown.
                If CDA.Datatype = enumBaseDataType.[ENUM] Then
                    If Not String.IsNullOrEmpty(CDA.Associated_enum) Then
                        If Not String.IsNullOrEmpty(m_Associated_ICD_file) Then
                            Dim objSCL As New cSCL(m_Associated_ICD_file)
                            sValue = objSCL.DetermineEnumerationValue(CDA.Associated_enum, CDA.Value)
                            sDA_type &= ": " & CDA.Associated_enum
                        End If
                    End If
                End If
                lvConfDA_Summary.Items.Add(CDA.SCL_Name & " - (" & sDA_type & ") " & sValue, nImage)
            End If
        Next CDA
    End Sub

    ''' <summary>
    ''' Lists the measurements found under the selected node, each with grey sub-items for minimum,
    ''' maximum and deadband.
    ''' </summary>
    Private Sub Update_Measurements_Summary(ByRef Node As TreeNode)
        Dim bMatched As Boolean
        Dim nImage As Integer

        lvMeas_Summary.Items.Clear()

        nImage = Get_Object_image_for_section(My.Resources.SECTION_MEASUREMENTS)

        For Each Meas As cMeas_object In m_MCLDataScratchPad.Measurements.Definitions
            bMatched = True

            If Find_Browser_treeview_MeasNode(Node.Nodes, Meas.SCL_Name, False) Is Nothing _
            Then bMatched = False
            If bMatched Then
                Dim sMultiplier As String = String.Empty
                Dim sUnits As String = String.Empty

                ' A multiplier is shown only when it is used. An ENUM multiplier shows its tag
                ' text; any other type shows a power of ten, so a value of 3 gives "10^3".
                If Meas.Multiplier.Used Then
                    If Meas.Multiplier.Datatype = enumBaseDataType.[ENUM] Then
                        sMultiplier = Meas.Multiplier.Enum_definition.GetTag(CType(Meas.Multiplier.Value, Integer))
                    Else
                        sMultiplier = "10^" & Meas.Multiplier.Value.ToString
                    End If
                End If


                Dim min_text As String = "       Min: "
                Dim max_text As String = "       Max: "
                Dim deadband_text As String = "       Deadband: "

                Dim Item As New ListViewItem(Meas.SCL_Name, nImage)

                ' Missing min, max or deadband values are shown as not specified.
                If Not Meas.Range_min.Value Is Nothing _
                Then min_text &= Meas.Range_min.Value.ToString & sMultiplier _
                Else min_text &= My.Resources.VALUE_NOT_SPECIFIED
                ' The multiplier suffix goes onto min and max but not onto the deadband.
                If Not Meas.Range_max.Value Is Nothing _
                Then max_text &= Meas.Range_max.Value.ToString & sMultiplier _
                Else max_text &= My.Resources.VALUE_NOT_SPECIFIED
                If Not Meas.Deadband.Value Is Nothing _
                Then deadband_text &= Meas.Deadband.Value.ToString _
                Else deadband_text &= My.Resources.VALUE_NOT_SPECIFIED

                Item.SubItems.Add(min_text, SystemColors.GrayText, SystemColors.Window, lvMeas_Summary.Font)
                Item.SubItems.Add(max_text, SystemColors.GrayText, SystemColors.Window, lvMeas_Summary.Font)
                Item.SubItems.Add(deadband_text, SystemColors.GrayText, SystemColors.Window, lvMeas_Summary.Font)
                lvMeas_Summary.Items.Add(Item)
            End If

        Next Meas
    End Sub


    ''' <summary>
    ''' Suspends layout on a control and every descendant, depth-first. It must be paired with
    ''' Resume_Layout on the same control, or layout of the nested controls stays suspended.
    ''' </summary>
    Private Sub Suspend_Layout(ByVal ForControl As Control)
        If Not ForControl Is Nothing Then
            ForControl.SuspendLayout()
            For Each ctl As Control In ForControl.Controls
                Suspend_Layout(ctl)
            Next ctl
        End If
    End Sub
    ''' <summary>
    ''' Resumes layout on a control and each descendant in the same depth-first order that
    ''' Suspend_Layout used. A Nothing control is ignored.
    ''' </summary>
    Private Sub Resume_Layout(ByVal ForControl As Control)
        If Not ForControl Is Nothing Then
            ForControl.ResumeLayout()
            For Each ctl As Control In ForControl.Controls
                Resume_Layout(ctl)
            Next ctl
        End If
    End Sub

    ''' <summary>
    ''' The label's Tag holds a text template in which "%n" is replaced by the FCDA count; with a
    ''' Tag of "%n items" and 5 entries, the label reads "5 items".
    ''' </summary>
    Private Sub Set_Dataset_FCDA_count()
        FCDA_Count_ToolStripLabel.Text = _
        FCDA_Count_ToolStripLabel.Tag.ToString.Replace("%n", lvDatSet_FCDA.Items.Count.ToString)
    End Sub

    ''' <summary>
    ''' Replaces both "%n" (the current FCDA count) and "%m" (nMax); a Tag of "%n / %m" with 3
    ''' entries and nMax 64 gives "3 / 64".
    ''' </summary>
    Private Sub Set_Dataset_FCDA_count(ByVal nMax As UInt32)

        FCDA_Count_ToolStripLabel.Text = _
        FCDA_Count_ToolStripLabel.Tag.ToString.Replace("%n", lvDatSet_FCDA.Items.Count.ToString).Replace("%m", nMax.ToString)

    End Sub

    ''' <summary>
    ''' Manual edit mode counts as active exactly when the enter-manual-mode toolbar button is
    ''' disabled, so every Configure_*_edit_mode check depends on that button's state.
    ''' </summary>
    Public Function In_Manual_edit_mode() As Boolean

        Return Not tbrToolBar_EnterManualMode.Enabled

    End Function

    Public Function GetSclFile() As SCLLib.cSCL
        ' Builds a new cSCL from the IED's file on each call; callers do not share one instance.
        Return New SCLLib.cSCL(m_IED.Filename)
    End Function

    '----------------------------------------------------------------------------------------
    Private Function Allow_GOOSE_Dataset_error_indication() As Boolean
        ' GOOSE dataset errors may be flagged only when the scratch-pad datasets are configurable.
        If m_MCLDataScratchPad.Dataset.Are_configurable _
        Then Return True _
        Else Return False
    End Function

    ''' <summary>
    ''' Reveals diagnostic fields only when the registry's engineer-mode flag is set. The MCL
    ''' version fields also need the IEC edition setting to equal 1.0.
    ''' </summary>
    Private Sub Configure_engineer_mode()

        If New cRegistryData().Engineer_mode Then

            If My.Settings.IEC_Edition = 1.0 Then
                lblMCL_Version.Visible = True
                MCL_version_textbox.Visible = True
            End If

            ' Unlike the version fields, the unique ID and the quality bit string show in engineer
            ' mode for every edition.
            lblUniqueID.Visible = True
            txtUniqueID.Visible = True

            txtExtRefQual_BitString.Visible = True

        End If
    End Sub
    ''' <summary>
    ''' Shows or hides the ExtRef quality controls as one group according to whether the MCL version
    ''' supports ExtRef quality, then sets up the SNTP time-server controls for whether the version
    ''' supports the combined SNTP structure.
    ''' </summary>
    Private Sub Configure_for_MCL_Version(ByVal Version As cMCL_Version_info)

        Dim MCL_Ver As New cMCL_version_validator(Version)

        ' set visibility for Quality:
        chkExtRef_AssignQuality.Visible = MCL_Ver.Version_supports_ExtRef_Quality
        numExtRefQualObjIdx.Visible = MCL_Ver.Version_supports_ExtRef_Quality
        VIQual_Goose_QuickPick_button.Visible = MCL_Ver.Version_supports_ExtRef_Quality
        lblExtRefQualBits.Visible = MCL_Ver.Version_supports_ExtRef_Quality
        chkExtRef_QualInvalid.Visible = MCL_Ver.Version_supports_ExtRef_Quality
        chkExtRef_QualOpBlocked.Visible = MCL_Ver.Version_supports_ExtRef_Quality
        chkExtRef_QualSource.Visible = MCL_Ver.Version_supports_ExtRef_Quality
        chkExtRef_QualTest.Visible = MCL_Ver.Version_supports_ExtRef_Quality
        ExtRef_QualDetailButton.Visible = MCL_Ver.Version_supports_ExtRef_Quality
        ' This can hide the bit string that Configure_engineer_mode showed, so the later of the
        ' two calls decides its visibility.
        txtExtRefQual_BitString.Visible = MCL_Ver.Version_supports_ExtRef_Quality

        ' set visibility for the SNTP TIME SERVER:
        Initialise_SNTP_TimeServer(MCL_Ver.Version_supports_combined_SNTP_Struct)

    End Sub

    ''' <summary>
    ''' Sets the check state of every node in the collection and in all its sub-trees to Locked,
    ''' recursing through child collections.
    ''' </summary>
    Private Sub Configure_Browser_state(ByVal Parent As TreeNodeCollection, ByVal Locked As Boolean)
        For Each Node As TreeNode In Parent
            Node.Checked = Locked
            If Node.Nodes.Count > 0 Then Configure_Browser_state(Node.Nodes, Locked)
        Next Node
    End Sub

    ''' <summary>
    ''' Replaces the caller's error provider: any existing one is cleared and disposed before a new
    ''' one is built for the control and shown. Because it is passed ByRef, the caller's variable
    ''' ends up holding the new provider.
    ''' </summary>
    Private Sub Show_error_marker(ByRef Error_Provider As cMCL_ErrorProvider, _
                                  ByRef Associated_control As Control, _
                                  ByVal ErrorType As cMCL_ErrorProvider.Error_type)
        If Not Error_Provider Is Nothing Then Error_Provider.Clear_and_dispose()
        Error_Provider = New cMCL_ErrorProvider(ErrorType, Associated_control)
        Error_Provider.Show()

    End Sub

    ''' <summary>
    ''' Builds an MMS dataset reference: the IED name is prefixed, the last backslash becomes "$"
    ''' and the other backslashes become "/". For example, IED name "IED1" and text "LD0\LLN0\DS1"
    ''' give "IED1LD0/LLN0$DS1". Text must contain at least one backslash.
    ''' </summary>
    Private Function Generate_MMS_Dataset_name(ByVal Text As String) As String
        Return _
         (m_IED.IEDName _
            & Text.Substring(0, Text.LastIndexOf("\")) _
            & "$" _
            & Text.Substring(Text.LastIndexOf("\") + 1)) _
            .Replace("\", "/")

    End Function


    ''' <summary>
    ''' In manual mode, enables the ctlModel and sboTimeout inputs from the named control object's
    ''' configurable flags; outside manual mode the controls are left untouched.
    ''' </summary>
    Private Sub Configure_Control_edit_mode(ByVal CtlObj_SCL_name As String)

        If Not In_Manual_edit_mode() Then Exit Sub
        '---------------------------------------------------------------------------------------------
        'defaults on new ctl obj
        '---------------------------------------------------------------------------------------------
        Dim CtlObj2Check As New cControl_object
        Dim CtlObjScratch As cControl_object = Nothing

        ' Both flags start off, so a control object that is not found leaves both inputs locked.
        CtlObj2Check.ctlModel.Is_configurable = False
        CtlObj2Check.sboTimeout.Is_configurable = False

        '---------------------------------------------------------------------------------------------
        'check control is configurable
        '---------------------------------------------------------------------------------------------
        For Each CtlObjScratch In m_MCLDataScratchPad.Control_objects.Definitions
            ' Exit For leaves CtlObjScratch on the definition whose SCL name matches.
            If String.Equals(CtlObjScratch.SCL_Name, CtlObj_SCL_name) Then Exit For
        Next CtlObjScratch
        If Not CtlObjScratch Is Nothing Then
            CtlObj2Check.ctlModel.Is_configurable = CtlObjScratch.ctlModel.Is_configurable
            CtlObj2Check.sboTimeout.Is_configurable = CtlObjScratch.sboTimeout.Is_configurable
        End If
        '--------------------------------------------------------------------------------------------------------------------------
        'override sbo timeout setting if ctlModel disallows activation
        '--------------------------------------------------------------------------------------------------------------------------
        If CtlObj2Check.sboTimeout.Is_configurable Then
            ' An SBO timeout only applies to select-before-operate models, so it is locked
            ' whenever the chosen model text lacks "sbo-", even if it is configurable in the data.
            If cmbControl_ctlModel.Text.Contains("sbo-") = False Then CtlObj2Check.sboTimeout.Is_configurable = False
        End If
        '--------------------------------------------------------------------------------------------------------------------------
        'apply configurable state
        '--------------------------------------------------------------------------------------------------------------------------
        cmbControl_ctlModel.Enabled = CtlObj2Check.ctlModel.Is_configurable
        numControl_sboTimeout.Enabled = CtlObj2Check.sboTimeout.Is_configurable
        cmbControl_ctlModel.BackColor = IIf(CtlObj2Check.ctlModel.Is_configurable, Color.White, SystemColors.ControlLight)
        numControl_sboTimeout.BackColor = IIf(CtlObj2Check.sboTimeout.Is_configurable, Color.White, SystemColors.ControlLight)


    End Sub

    ''' <summary>
    ''' In manual mode, enables the measurement's multiplier, deadband, min and max inputs, and the
    ''' set-deadband command, from the scratch-pad definition with the given SCL name.
    ''' </summary>
    Private Sub Configure_MeasDA_edit_mode(ByVal MeasDA_SCL_name As String)

        If Not In_Manual_edit_mode() Then Exit Sub
        '---------------------------------------------------------------------------------------------
        'load defaults on new measurement
        '---------------------------------------------------------------------------------------------
        Dim MeasObj2Check As New cMeas_object
        Dim MeasObjScratch As cMeas_object = Nothing
        MeasObj2Check.Deadband.Is_configurable = False
        MeasObj2Check.Range_min.Is_configurable = False
        MeasObj2Check.Range_max.Is_configurable = False
        '---------------------------------------------------------------------------------------------
        'load corresponding values from scratchpad
        '---------------------------------------------------------------------------------------------
        For Each MeasObjScratch In m_MCLDataScratchPad.Measurements.Definitions
            If String.Equals(MeasObjScratch.SCL_Name, MeasDA_SCL_name) Then Exit For
        Next MeasObjScratch
        If Not MeasObjScratch Is Nothing Then
            MeasObj2Check.Deadband.Is_configurable = MeasObjScratch.Deadband.Is_configurable
            MeasObj2Check.Range_min.Is_configurable = MeasObjScratch.Range_min.Is_configurable
            MeasObj2Check.Range_max.Is_configurable = MeasObjScratch.Range_max.Is_configurable
            MeasObj2Check.Multiplier.Is_configurable = MeasObjScratch.Multiplier.Is_configurable
        End If
        '--------------------------------------------------------------------------------------------------------------------------
        'deadband config is allowed if either range_max or range_min are configurable
        '--------------------------------------------------------------------------------------------------------------------------
        Dim bDeadbandAllowed As Boolean = MeasObj2Check.Range_max.Is_configurable Or MeasObj2Check.Range_min.Is_configurable
        '--------------------------------------------------------------------------------------------------------------------------
        'check range provided to deadband
        'if range is provided, override the deadband
        '--------------------------------------------------------------------------------------------------------------------------
        If Not bDeadbandAllowed Then
            ' With neither bound configurable, the fixed range decides whether a deadband is
            ' allowed: it is allowed when the stored min and max differ as numbers.
            bDeadbandAllowed = IIf((CDbl(MeasObjScratch.Range_min.Value) <> CDbl(MeasObjScratch.Range_max.Value)), True, False)
        End If
        '--------------------------------------------------------------------------------------------------------------------------
        'apply config to controls
        '--------------------------------------------------------------------------------------------------------------------------
        Dim bRangeAllowed As Boolean
        cmbMeas_Multiplier.Enabled = MeasObj2Check.Multiplier.Is_configurable
        numMeas_Deadband.Enabled = MeasObj2Check.Deadband.Is_configurable
        ' The min and max inputs are disabled when both limit strings are present and equal, for
        ' example both "0", even if the bounds are marked configurable.
        bRangeAllowed = Not String.IsNullOrEmpty(MeasObjScratch.min_limit) AndAlso _
                        Not String.IsNullOrEmpty(MeasObjScratch.max_limit) AndAlso _
                        (MeasObjScratch.min_limit = MeasObjScratch.max_limit)
        numMeas_min.Enabled = _
                            MeasObj2Check.Range_min.Is_configurable AndAlso _
                            Not bRangeAllowed
        numMeas_max.Enabled = _
                            MeasObj2Check.Range_max.Is_configurable AndAlso _
                            Not bRangeAllowed
        ' The set-deadband command follows the range rules above, while the deadband input itself
        ' follows the deadband's own configurable flag.
        cmdMeas_SetDeadband.Enabled = bDeadbandAllowed

        cmbMeas_Multiplier.BackColor = IIf(MeasObj2Check.Multiplier.Is_configurable, Color.White, SystemColors.ControlLight)
        numMeas_Deadband.BackColor = IIf(MeasObj2Check.Deadband.Is_configurable, Color.White, SystemColors.ControlLight)
        numMeas_min.BackColor = IIf(MeasObj2Check.Range_min.Is_configurable, Color.White, SystemColors.ControlLight)
        numMeas_max.BackColor = IIf(MeasObj2Check.Range_max.Is_configurable, Color.White, SystemColors.ControlLight)

    End Sub

    ''' <summary>
    ''' In manual mode, sets the expression, default-value and target-value inputs and the unmap
    ''' button from the chosen data type and expression. The quality controls are then updated in
    ''' every mode.
    ''' </summary>
    Private Sub Configure_ExtRef_edit_mode()

        If In_Manual_edit_mode() Then
            ' 29.12.17: digital DCD impacts ExtRef:
            '---------------------------------------------------------------------------------------------
            'datatype ENUM can only be mapped in DBpos
            'expression: DBpos
            'default value:valid
            'no range, vmd binding and no quality to provide
            'first datatype value has to match described dbpos
            '---------------------------------------------------------------------------------------------
            If Not String.IsNullOrEmpty(cmbExtRefDataType.Text) AndAlso _
            Convert.ToInt32(Get_enum_value_from_description_attr( _
            cmbExtRefDataType.Text, GetType(MCLLib.enumGSEBaseType))) = MCLLib.enumGSEBaseType.DPS Then

                ' A DPS signal is forced to pass-through with last-known default, and both combo
                ' boxes are locked so those choices cannot change.
                Dim nExpression As MCLLib.enumExpression = MCLLib.enumExpression.PASSTHROUGH
                Dim nDefault As MCLLib.enumDefaultValue = MCLLib.enumDefaultValue.LastKnown

                cmbExtRefExpression.SelectedItem = Get_enum_description_from_attr(nExpression)
                cmbExtRefExpression.Enabled = False
                cmbExtRefDefault.SelectedItem = Get_enum_description_from_attr(nDefault)
                cmbExtRefDefault.Enabled = False
            Else
                cmbExtRefExpression.Enabled = True
                cmbExtRefDefault.Enabled = True
            End If


            ' No expression chosen leaves the target value editable; pass-through disables it,
            ' because pass-through uses no target value.
            If String.IsNullOrEmpty(cmbExtRefExpression.Text) Then
                numExtRefTargetValue.Enabled = True
            Else
                numExtRefTargetValue.Enabled = IIf( _
                    Convert.ToInt32(Get_enum_value_from_description_attr(cmbExtRefExpression.Text, GetType(MCLLib.enumExpression))) = MCLLib.enumExpression.PASSTHROUGH, False, True _
                )
            End If
            '---------------------------------------------------------------------------------------------
            'ext ref source path allows unmapping:
            '---------------------------------------------------------------------------------------------
            ExtRef_UnmapButton.Enabled = Not String.IsNullOrEmpty(txtExtRefSrcPath.Text)
        End If

        Configure_ExtRef_Qual_edit_mode()

    End Sub

    ''' <summary>
    ''' Shows and enables the ExtRef quality controls for the chosen GSE base type. Everything is
    ''' hidden when the MCL version lacks ExtRef quality support.
    ''' </summary>
    Private Sub Configure_ExtRef_Qual_edit_mode()

        Dim MCL_Ver As New cMCL_version_validator(m_MCLDataScratchPad)

        If Not MCL_Ver.Version_supports_ExtRef_Quality Then
            agpExtRefQual.Visible = False
            agpExtRefQualDetail.Visible = False
            Exit Sub
        End If

        Dim oMCL As New cMCL(Nothing)
        Dim nGSEBasetyp As MCLLib.enumGSEBaseType = Get_enum_value_from_description_attr(cmbExtRefDataType.Text, GetType(MCLLib.enumGSEBaseType))
        ' A complex GSE type carries its own quality, so the separate quality assignment is
        ' offered only for simple types.
        Dim bIsComplex As Boolean = oMCL.Is_complex_datatype(nGSEBasetyp)

        ' 27.04.17: set the qual-visibility only, if manual edit mode is activated!
        If In_Manual_edit_mode() Then
            ' 26.04.17:
            ' The display of allowed quality-elements is taken on from the used GSE-datatype
            '---------------------------------------------------------------------------------------------------------------------
            ' The assignment of quality is configurable:
            chkExtRef_AssignQuality.Enabled = Not bIsComplex AndAlso nGSEBasetyp <> 0
            numExtRefQualObjIdx.Enabled = chkExtRef_AssignQuality.Enabled AndAlso chkExtRef_AssignQuality.Checked
            numExtRefQualElmIdx.Enabled = chkExtRef_AssignQuality.Enabled AndAlso chkExtRef_AssignQuality.Checked
            numExtRefQualObjIdx.BackColor = IIf(chkExtRef_AssignQuality.Enabled, Color.White, SystemColors.ControlLight)
            numExtRefQualElmIdx.BackColor = IIf(chkExtRef_AssignQuality.Enabled, Color.White, SystemColors.ControlLight)
            VIQual_Goose_QuickPick_button.Enabled = numExtRefQualObjIdx.Enabled
            ' The quality-bit checkboxes and the detail button open either through an active
            ' quality assignment on a simple type or directly for a non-zero complex type.
            chkExtRef_QualInvalid.Enabled = numExtRefQualObjIdx.Enabled Or (bIsComplex AndAlso nGSEBasetyp <> 0)
            chkExtRef_QualOpBlocked.Enabled = numExtRefQualObjIdx.Enabled Or (bIsComplex AndAlso nGSEBasetyp <> 0)
            chkExtRef_QualSource.Enabled = numExtRefQualObjIdx.Enabled Or (bIsComplex AndAlso nGSEBasetyp <> 0)
            chkExtRef_QualTest.Enabled = numExtRefQualObjIdx.Enabled Or (bIsComplex AndAlso nGSEBasetyp <> 0)
            ExtRef_QualDetailButton.Enabled = numExtRefQualObjIdx.Enabled Or (bIsComplex AndAlso nGSEBasetyp <> 0)
        End If
        ' These visibility lines run in every mode, so the quality group is hidden outside manual
        ' mode too whenever the type is not complex and non-zero.
        agpExtRefQual.Visible = bIsComplex AndAlso nGSEBasetyp <> 0
        ' The detail group appears when any of the eight characters from position 2 of the bit
        ' string is "1", so the string must hold at least ten characters.
        agpExtRefQualDetail.Visible = txtExtRefQual_BitString.Text.Substring(2, 8).Contains("1")

    End Sub

    ''' <summary>
    ''' Sets the FCDA toolbar buttons from the FCDA list with no selected item and disables refresh;
    ''' the dataset reference is not used.
    ''' </summary>
    Private Sub Configure_Dataset_edit_mode(ByVal Datset_Ref As String)

        Set_FCDA_Toolbar_button_states(lvDatSet_FCDA, Nothing)
        FCDA_Refresh_ToolStripButton.Enabled = False

    End Sub

    ''' <summary>
    ''' Enables the configurable-attribute editor keyed CONFDA_CTL_KEY in manual mode when the named
    ''' attribute is configurable, and tints it white or grey. A checkbox keeps its own back colour.
    ''' </summary>
    Private Sub Configure_ConfDA_edit_mode(ByVal ConfDA_Ref As String)
        Try

            ' IndexOfKey gives -1 for an absent key, so the indexer then throws and the catch
            ' below leaves every control unchanged.
            Dim ConfDA_Check As System.Windows.Forms.Control = gtlpConfDA.Controls(gtlpConfDA.Controls.IndexOfKey(CONFDA_CTL_KEY))
            Dim bIs_configurable As Boolean = False
            ' Outside manual mode these defaults apply, so the editor is always disabled and grey
            ' there.
            Dim ControlColour As Color = SystemColors.ControlLight

            If In_Manual_edit_mode() Then


                Dim CDA As cConf_DA = Nothing
                For Each CDA In m_MCLDataScratchPad.Configurable_DA.Definitions
                    If String.Equals(CDA.SCL_Name, ConfDA_Ref) Then Exit For
                Next CDA

                ' CDA is the matching definition after Exit For.
                bIs_configurable = CDA.Is_configurable

                ControlColour = IIf(CDA.Is_configurable, Color.White, SystemColors.ControlLight)

            End If

            ConfDA_Check.Enabled = bIs_configurable
            If Not TypeOf ConfDA_Check Is System.Windows.Forms.CheckBox Then _
                ConfDA_Check.BackColor = ControlColour

        Catch ex As Exception

        End Try
    End Sub

End Class

Imports MCLLib
Imports SCLLib

Partial Public Class frmMain
    Inherits Form

#Region "Information Section"
    Private Sub Patch_SNTP(Of SCL_Type)(MCL As cMCLData, ByRef SCL As Object)
        'Analyse SNTP servers required.
        Call Set_sub_status(My.Resources.SUB_STATUS_EXPORTING_SNTP)

        Dim Keypad_Access_point = Find_IED_AccessPoint(Of SCL_Type)(SCL, "")
        If Keypad_Access_point IsNot Nothing Then
            'The TEMPLATE Access point exits.
            'First define the keypad SNTP time server.
            Keypad_Access_point.clock = MCL.SNTPConfig.Time_server

            If SCL.IEDs IsNot Nothing Then
                'Next define the ethernet SNTP servers.
                If MCL.SNTPConfig.SNTPServers IsNot Nothing AndAlso MCL.SNTPConfig.SNTPServers.Length > 0 AndAlso SCL.IEDs(0).Private IsNot Nothing Then
                    ' Every schema string other than V1.4 takes the 1.7 branch. The list element
                    ' type must match the schema so that ToArray yields the array type the IED's
                    ' Private property holds.
                    If m_SchemaVer.Equals(SCHEMA_VER1_4) Then    'Versions 1.4 and older
                        Dim priv As List(Of SCL_Exporter.SCL_Processor1_4.tPrivate) = New List(Of SCL_Exporter.SCL_Processor1_4.tPrivate)
                        ' The private elements are copied into a list so UpdateSNTPPrivateElements
                        ' can add or remove entries; the result is written back below.
                        priv.AddRange(SCL.IEDs(0).Private)
                        UpdateSNTPPrivateElements(priv, MCL.SNTPConfig)
                        SCL.IEDs(0).Private = priv.ToArray
                    Else
                        Dim priv As List(Of SCL_Exporter.SCL_Processor1_7.tPrivate) = New List(Of SCL_Exporter.SCL_Processor1_7.tPrivate)
                        priv.AddRange(SCL.IEDs(0).Private)
                        UpdateSNTPPrivateElements(priv, MCL.SNTPConfig)
                        SCL.IEDs(0).Private = priv.ToArray
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "Configuration Section"
    Private Sub Patch_Configurable_DA(Of SCL_Type)(MCL As cMCLData, ByRef SCL As Object)
        'Analyse Configurable_DA definitions (if any are to be exported).
        Call Set_sub_status(My.Resources.SUB_STATUS_EXPORTING_CONF_DA)

        ' With no definitions nothing is looked up or written.
        If MCL.Configurable_DA.Definitions.Length > 0 Then
            ' The value type is looked up in the namespace of SCL_Type so the same routine serves
            ' both schema versions; the True argument throws if tVal is missing there.
            Dim val_type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tVal", True)

            Dim SCL_tab_rep = Find_IED_server(Of SCL_Type)(SCL, "")
            Dim SCL_file As New cSCL(m_ICD_file)

            If SCL_tab_rep IsNot Nothing Then
                For Each cda In MCL.Configurable_DA.Definitions
                    For Each log_dev In SCL_tab_rep.LogicalDevices
                        If Equals(log_dev.Instance, cda.DA_LD) Then
                            'This is the definition of the LD.
                            'The first operation is to locate the LN in which the data attribute can be found.
                            Dim SCL_LN As Object = Nothing
                            ' These stay empty for LLN0, which has no prefix or instance.
                            Dim LN_prefix = String.Empty
                            Dim LN_lnClass = String.Empty
                            Dim LN_Inst = String.Empty
                            'Locate the LN.
                            If String.Equals(cda.DA_LN, "LLN0") Then
                                'if the DA_LN of the cda is LLN0 then we use the LN0.
                                SCL_LN = Find_DAI(Of SCL_Type)(log_dev.LN0, cda.Name)
                                LN_lnClass = "LLN0"
                            Else
                                'Otherwise find the LN that is defined by cda.DA_LN.
                                For Each LN In log_dev.LNs
                                    ' The match key is prefix, class and instance joined, e.g.
                                    ' prefix "", class "PTOC", instance 1 gives "PTOC1". If
                                    ' several LNs match, the last one wins.
                                    If String.Equals(String.Concat(LN.Prefix, LN.Class, LN.Instance.ToString), cda.DA_LN) Then
                                        SCL_LN = Find_DAI(Of SCL_Type)(LN, cda.Name)
                                        'Keep the LN prefix, Class & Inst to create/locate the DOI elements.
                                        LN_prefix = LN.Prefix
                                        LN_lnClass = LN.Class
                                        LN_Inst = LN.Instance.ToString
                                    End If
                                Next
                            End If
                            If SCL_LN IsNot Nothing Then
                                'Sort out the path info in SCL format.
                                Dim path As New cPath
                                path.LD.Inst = cda.DA_LD
                                path.LN.Prefix = LN_prefix
                                path.LN.lnClass = LN_lnClass
                                path.LN.Inst = LN_Inst
                                path.FC = cda.DA_FC
                                path.DOName = cda.Name
                                ' The raw value is used unless the data type resolves, in which
                                ' case it is converted to its enumerated form.
                                Dim path_val As String = cda.Value.ToString
                                Dim type_id As String = String.Empty
                                SCL_file.GetDataElementType(ICD_IED_NAME, path, type_id, "")
                                If Not String.IsNullOrEmpty(type_id) Then
                                    '2.10.9.8 Conversion of the enumerated type values.
                                    path_val = SCL_file.DetermineEnumerationValue(type_id, cda.Value)
                                End If
                                ' A DAI without values gets exactly one; one that already has
                                ' values has every one overwritten with the same text.
                                If SCL_LN.Values Is Nothing Then
                                    'Array to store the DA value.
                                    SCL_LN.Values = Array.CreateInstance(val_type, 1)
                                    SCL_LN.Values(0) = Activator.CreateInstance(val_type)
                                    SCL_LN.Values(0).Value = path_val
                                Else
                                    'Update all the Dav values.
                                    For Each Dav In SCL_LN.Values
                                        Dav.Value = path_val
                                    Next
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If
    End Sub
#End Region

#Region "Communication Section"
    Private Sub Patch_Datasets(Of SCL_Type)(MCL As cMCLData, ByRef SCL As Object)
        'Analyse Datasets that say they are configurable.
        Call Set_sub_status(My.Resources.SUB_STATUS_EXPORTING_DATASETS)

        ' Datasets are only exported when the device marks them configurable; otherwise the
        ' template's LNs are left as they are.
        If MCL.Dataset.Are_configurable = True AndAlso MCL.Dataset.Definitions.Length > 0 Then
            Dim clone As New Cloner
            Dim SCL_file As New cSCL(m_ICD_file)

            Dim LD0inst As String = String.Empty
            Dim ServerElement = Find_IED_server(Of SCL_Type)(SCL, LD0inst)

            If ServerElement IsNot Nothing Then
                'We have an server element for the ICD file on which we can model the data sets for the NGT.
                'Define the list of datasets and then add them to the NGT template.
                For Each dataset In MCL.Dataset.Definitions
                    'Build the templates.
                    Dim LogNode As Object = Find_LogicalNode(ServerElement, dataset.LD_inst, dataset.LN_inst)
                    ' Datasets whose LD and LN cannot be found in the template are dropped without
                    ' notice.
                    If LogNode IsNot Nothing Then
                        'Sort out the dataset type.
                        Dim dataset_type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tDataSet", True)
                        Dim fcda_type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tFCDA", True)
                        Dim SCL_dataset As Object = Activator.CreateInstance(dataset_type)

                        With SCL_dataset
                            'Sort out the general data set information.
                            .Name = dataset.Name
                            'Sort out the Functionally Constrained Data Attributes (FCDA) in the data set.
                            Dim objectIndex As Integer = 0
                            If dataset.FCDA_Elements.Length > 0 Then
                                ' One FCDA slot per source element, filled in order through
                                ' objectIndex.
                                .FCDAs = Array.CreateInstance(fcda_type, dataset.FCDA_Elements.Length)
                                For Each dataset_sdo In dataset.FCDA_Elements
                                    .FCDAs(objectIndex) = Activator.CreateInstance(fcda_type)
                                    'The FCDA is of the form:
                                    '   LD_Inst / [<LN.Prefix><LN.lnClass><LN.Inst>] .<DO>[.<DO>]*[<Attribute>]
                                    'Sort out the LD instance name.
                                    Dim FCDA As String() = dataset_sdo.Split(New Char() {"/"c, "."c})
                                    If FCDA.Length >= 2 Then
                                        ' The LD and LN parts are resolved against the template;
                                        ' an element whose LN cannot be found gets no path and is
                                        ' skipped.
                                        Dim new_path As cPath = SCL_file.Get_LogicalNode_signal_path(ICD_IED_NAME, LD0inst, FCDA(0), FCDA(1))
                                        If new_path Is Nothing Then
                                            Continue For
                                        End If
                                        With .FCDAs(objectIndex)
                                            .LogicalDeviceInstance = new_path.LD.Inst
                                            .LogicalNodePrefix = new_path.LN.Prefix
                                            .LogicalNodeClass = new_path.LN.lnClass
                                            .LogicalNodeInstance = new_path.LN.Inst
                                            If FCDA.Length >= 3 Then
                                                .FunctionalConstraint = Get_FC_Enumerated_value(FCDA(2))
                                                'There are 3 parts to the Domain Objects:
                                                '   <DO>, <DO>[.<DO>]* and <DO>[.<DO>]*[<Attribute>].
                                                'Assume that there is only 1 domain object.
                                                'Determine the FC, and DO.
                                                new_path.FC = FCDA(2)
                                                For objectIx = 3 To FCDA.Length - 1    'Index to the end of the data set.
                                                    ' IIf keeps the first DO name free of a leading dot,
                                                    ' so parts Op and general join as "Op.general".
                                                    new_path.DOName = new_path.DOName & CStr(IIf(String.IsNullOrEmpty(new_path.DOName), "", ".")) & FCDA(objectIx)
                                                Next
                                                'Determine if the last element in the FCDA list identifies a basic data attribute.
                                                If SCL_file.Is_ObjRef_a_basic_datatype(ICD_IED_NAME, new_path) Then
                                                    'Yes it is so strip out the last element.
                                                    For i = 3 To FCDA.Length - 2    'Index to the penultimate data set element.
                                                        ' The loop stops at the penultimate part because the
                                                        ' last part goes into DataAttributeName below.
                                                        .DataObjectName = .DataObjectName & CStr(IIf(String.IsNullOrEmpty(.DataObjectName), "", ".")) & FCDA(i)
                                                    Next
                                                    .DataAttributeName = FCDA(FCDA.Length - 1)
                                                Else
                                                    'No it is not.  Copy the complete domain structure name.
                                                    .DataObjectName = new_path.DOName
                                                End If
                                            End If
                                        End With
                                    End If
                                    objectIndex += 1 'Increment to the next object.
                                Next
                                If objectIndex < .FCDAs.Length Then
                                    Dim filled_fcdas As Array = Array.CreateInstance(fcda_type, objectIndex)
                                    Array.Copy(.FCDAs, filled_fcdas, objectIndex)
                                    .FCDAs = filled_fcdas
                                End If
                            End If
                        End With

                        'Add the dataset to the logical node.
                        If LogNode.DataSets Is Nothing Then
                            'First dataset to be stored.
                            LogNode.DataSets = Array.CreateInstance(dataset_type, 1)
                        Else
                            'Others already exist so increase the number by 1.
                            System.Array.Resize(LogNode.DataSets, LogNode.DataSets.Length + 1)
                        End If
                        'Create a deep copy of the dataset because the copy instance will progressively alter SCL_dataset.
                        LogNode.DataSets(LogNode.DataSets.Length - 1) = clone.Create_copy(SCL_dataset)
                    End If
                Next
            End If
        End If
    End Sub
#End Region
End Class

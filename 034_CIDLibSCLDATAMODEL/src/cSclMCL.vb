' Merges configuration data from an MCL model into an SCL file loaded into a generated SCL object
' model, writes the result to an output file, then post-processes that file as XML.
' EncodeMCLDataIntoSCL is the entry point: PerformConversion deserialises the input,
' PatchMCLDataIntoSCL runs the patch steps in a fixed order, and the writer saves the model. The
' file is then rewritten to escape quotes, stripped of unmatched GOOSE/GSSE ExtRefs, and given
' measurement limits. Model members are reached late-bound through Object, and model types are
' resolved by name from SCLType's assembly and namespace, so one code path serves several SCL
' models. Subclasses supply PatchIEDName and GetFCEnumeratedValue.
Imports System.Xml

Public MustInherit Class cSclMCL

#Region "Members"
    Protected m_InputFile As String
    Protected m_OutputFile As String
    ''' <summary>
    ''' Name of the first IED as it was in the input file, captured before PatchIEDName runs; it is
    ''' the key passed to m_SCLLibrary lookups, which were loaded from the unmodified input.
    ''' </summary>
    Protected m_ExistingIEDName As String
    ''' <summary>
    ''' Name of the first access point of the first IED, captured at the same time as
    ''' m_ExistingIEDName.
    ''' </summary>
    Protected m_ExistingAPName As String
    ''' <summary>
    ''' Lookup library built over the input file in EncodeMCLDataIntoSCL; PatchDatasets and
    ''' UpdateConfDA query it, so it must exist before PerformConversion runs.
    ''' </summary>
    Protected m_SCLLibrary As SCLLib.cSCL
    ''' <summary>
    ''' Inserted into the save-failed message when EncodeMCLDataIntoSCL catches an exception; this
    ''' class only resets it to empty.
    ''' </summary>
    Protected m_LastProcessedSection As String
    Public ErrorMessage As String
    ''' <summary>
    ''' When True, a failure in EncodeMCLDataIntoSCL also shows a message box; otherwise the caller
    ''' must read ErrorMessage.
    ''' </summary>
    Public ShowMessages As Boolean
#End Region

    ''' <summary>
    ''' Protected, so only subclasses construct it; all strings start empty rather than Nothing and
    ''' message boxes are on by default.
    ''' </summary>
    Protected Sub New()


        m_InputFile = String.Empty
        m_OutputFile = String.Empty
        m_ExistingIEDName = String.Empty
        m_ExistingAPName = String.Empty
        m_LastProcessedSection = String.Empty
        ErrorMessage = String.Empty
        ShowMessages = True
    End Sub
#Region "Methods"
#Region "Status message"
    ''' <summary>
    ''' Raised at the start of each patch step that has work to do and before the output file is
    ''' generated, so a UI can show progress.
    ''' </summary>
    Public Event StatusMessage(ByVal Msg As String)
#End Region
    ''' <summary>
    ''' Returns True only if every stage completes; any exception from reading, patching, writing or
    ''' post-processing is caught here, sets ErrorMessage and yields False. The output file is
    ''' written and then reopened twice, so each later stage sees the changes of the earlier ones.
    ''' </summary>
    Public Overridable Function EncodeMCLDataIntoSCL(Of SCLType)(ByVal MCLData As MCLLib.cMCLData, ByVal InputSCLFile As String, ByVal OutputFile As String) As Boolean
        Dim RVal As Boolean = False
        Try
            ' The input path and lookup library must be set before PerformConversion, because the
            ' patch steps read m_InputFile and query m_SCLLibrary.
            m_InputFile = InputSCLFile
            'Create an SCL library object for look ups
            m_SCLLibrary = New SCLLib.cSCL(m_InputFile)
            m_OutputFile = OutputFile

            ' Writes the patched model to m_OutputFile; everything after this works on that saved
            ' file rather than on the in-memory model.
            PerformConversion(Of SCLType)(MCLData)
            ' Rewrites the output file in place, using the same path as both source and
            ' destination.
            CommonsLib.XmlUtils.EscapeApostropheAndQuoteInFile(OutputFile, OutputFile)
            ' Needs the file just written; it loads, prunes and saves m_OutputFile again.
            RemoveUnusedExtRefs(MCLData.ExternalBinding.Mapped_signals)

            'After the conversion, set limits via SCL  before writing the output file
            Dim OutputSCL As New SCLLib.cSCL(OutputFile)
            ' Uses the IED and access point names from the MCL data, which may differ from the
            ' names in the input file after PatchIEDName.
            OutputSCL.SetMeasurementsLimits(MCLData.IEDDetails.IEDName, MCLData.CommunicationsConfig.APName, GetCurrentMeasurementsLimits(MCLData.Measurements.Definitions))

            RVal = True
        Catch ex As Exception
            ' The message is built from m_LastProcessedSection, not from the exception.
            ErrorMessage = String.Format(My.Resources.ERROR_SAVE_FAILED, m_LastProcessedSection)
            If ShowMessages Then
                gMsgBox.MessageBox.Show(ErrorMessage, My.Resources.VALUE_SCL, gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Error)
            End If
        End Try
        Return RVal
    End Function
    ''' <summary>
    ''' Builds one limit entry per measurement definition, in the same order, copying its SCL name
    ''' and min and max limits. An empty definitions array gives an empty result, since the bounds
    ''' become 0 To -1 and the loop never runs.
    ''' </summary>
    Private Function GetCurrentMeasurementsLimits(ByVal definitions() As MCLLib.cMeas_object) As SCLLib.MeasurementsLimit()
        Dim RVal(0 To definitions.Length - 1) As SCLLib.MeasurementsLimit
        For i As Integer = 0 To definitions.Length - 1
            RVal(i) = New SCLLib.MeasurementsLimit
            With RVal(i)
                .Name = definitions(i).SCL_Name
                .MinLimit = definitions(i).min_limit
                .MaxLimit = definitions(i).max_limit
            End With
        Next
        Return RVal
    End Function

    ''' <summary>
    ''' Deserialises the input file into SCLType, applies the MCL data to that object, and saves it
    ''' to m_OutputFile.
    ''' </summary>
    Protected Overridable Sub PerformConversion(Of SCLType)(ByVal MCLData As MCLLib.cMCLData)
        Dim Reader As New Reader(Of SCLType)(m_InputFile)
        Dim SCL As SCLType = Reader.SCL_Data
        PatchMCLDataIntoSCL(Of SCLType)(MCLData, SCL)
        RaiseEvent StatusMessage(My.Resources.STATUS_GENERATING_FILE)
        Dim Writer As New Writer(Of SCLType)(m_OutputFile, SCL)
        Writer.Save()
    End Sub

    ''' <summary>
    ''' Runs every patch step on the same model object. Each step looks up its own targets (first
    ''' IED, first access point, first subnetwork) and does nothing if they are absent.
    ''' </summary>
    Protected Overridable Sub PatchMCLDataIntoSCL(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
        'Register the existing IED name as it forms part of the key to the device
        m_ExistingIEDName = SCL.IED(0).Name
        ' Both names must be read before PatchIEDName can rename the IED; later lookups in
        ' m_SCLLibrary depend on the original names.
        m_ExistingAPName = SCL.IED(0).AccessPoint(0).Name

        ' Order matters: the IED name is patched before communications, and datasets are added
        ' before publishing and report control blocks set their datSet references.
        PatchSCLHeader(Of SCLType)(MCL, SCL)
        PatchIEDName(Of SCLType)(MCL, SCL)
        PatchCommunications(Of SCLType)(MCL, SCL)
        PatchSNTP(Of SCLType)(MCL, SCL)
        PatchConfigurableDA(Of SCLType)(MCL, SCL)
        PatchDatasets(Of SCLType)(MCL, SCL)
        PatchExternalBinding(Of SCLType)(MCL, SCL)
        PatchPublishing(Of SCLType)(MCL, SCL)
        PatchReportControlBlocks(Of SCLType)(MCL, SCL)
    End Sub
    ''' <summary>
    ''' Removes each GOOSE or GSSE ExtRef whose intAddr does not equal the DestPath_DA of a mapped
    ''' signal of the same service type. ExtRefs with any other service type, or with none, are
    ''' kept. An Inputs-style parent left with no non-whitespace children is removed as well.
    ''' </summary>
    Private Sub RemoveUnusedExtRefs(ByVal MappedSignals() As MCLLib.cSignal)

        Dim XmlDoc As New Xml.XmlDocument
        ' Whitespace nodes are kept so that the indentation before each removed element can be
        ' removed with it and the file layout stays tidy.
        XmlDoc.PreserveWhitespace = True
        XmlDoc.Load(m_OutputFile)
        Dim ExtRefs As XmlNodeList = XmlDoc.GetElementsByTagName("ExtRef")

        ' Nodes are only collected here and removed in a second loop; ExtRefs is a live list, and
        ' removing nodes while iterating it would disturb the enumeration.
        Dim ExtRefsToDelete As New List(Of XmlNode)
        For Each ext As XmlNode In ExtRefs
            Dim GooseID As String = String.Empty
            Dim AvailableAsPublishingSignal As Boolean = False
            Dim ServiceType As String = String.Empty
            For Each att As XmlAttribute In ext.Attributes
                ' Attribute names are matched with Contains, so prefixed forms of serviceType and
                ' intAddr also match. An empty value leaves the default.
                If att.Name.Contains("serviceType") AndAlso Not String.IsNullOrEmpty(att.Value) Then ServiceType = att.Value
                If att.Name.Contains("intAddr") AndAlso Not String.IsNullOrEmpty(att.Value) Then
                    GooseID = att.Value
                End If
            Next
            'Check if this exists in our list of published signals
            If Not String.IsNullOrEmpty(GooseID) Then
                ' A GOOSE ExtRef matches only GOOSE signals, and a GSSE ExtRef only GSSE signals;
                ' the address comparison is case-sensitive.
                If ServiceType = "GOOSE" Or ServiceType = "GSSE" Then
                    For Each sig In MappedSignals
                        If (sig.Type = MCLLib.eCommsService.GOOSE AndAlso ServiceType = "GOOSE") Or (sig.Type = MCLLib.eCommsService.GSSE AndAlso ServiceType = "GSSE") Then
                            If String.Equals(sig.DestPath_DA, GooseID) Then
                                AvailableAsPublishingSignal = True
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            ' A GOOSE or GSSE ExtRef with an empty intAddr never matches, so it is always deleted.
            If AvailableAsPublishingSignal = False AndAlso (ServiceType = "GOOSE" Or ServiceType = "GSSE") Then
                ExtRefsToDelete.Add(ext)
            End If
        Next

        Dim ExtRefParent As XmlNode = Nothing
        For Each Node As XmlNode In ExtRefsToDelete
            ExtRefParent = Node.ParentNode
            If Not ExtRefParent Is Nothing Then
                Dim PreviousWhiteSpace As Object = Node.PreviousSibling

                ' Removes the whitespace text node that precedes the ExtRef, so no blank
                ' indentation line is left behind.
                If Not PreviousWhiteSpace Is Nothing AndAlso PreviousWhiteSpace.NodeType = XmlNodeType.Whitespace Then ExtRefParent.RemoveChild(PreviousWhiteSpace)
                ExtRefParent.RemoveChild(Node)
                ' The parent is removed only if it is attached to a grandparent; IsNotEmpty treats
                ' a parent holding only whitespace as empty.
                If (Not ExtRefParent.HasChildNodes OrElse Not IsNotEmpty(ExtRefParent)) AndAlso Not ExtRefParent.ParentNode Is Nothing Then
                    PreviousWhiteSpace = ExtRefParent.PreviousSibling
                    If Not PreviousWhiteSpace Is Nothing AndAlso PreviousWhiteSpace.NodeType = XmlNodeType.Whitespace Then ExtRefParent.ParentNode.RemoveChild(PreviousWhiteSpace)
                    ExtRefParent.ParentNode.RemoveChild(ExtRefParent)
                End If
            End If
        Next
        ' Overwrites the output file with the pruned document.
        XmlDoc.Save(m_OutputFile)

    End Sub
    ''' <summary>
    ''' Returns True as soon as any non-whitespace child has been seen; returns False for a node
    ''' with no children or only whitespace children.
    ''' </summary>
    Public Function IsNotEmpty(ByVal node As XmlNode) As Object
        Dim RVal As Object = False
        For Each child As XmlNode In node.ChildNodes
            If Not child.NodeType = XmlNodeType.Whitespace Then RVal = True
        Next
        Return RVal
    End Function

    ''' <summary>
    ''' Any exception, such as a missing SCLID or version, is swallowed, so the header keeps its old
    ''' values and the other patch steps still run.
    ''' </summary>
    Protected Overridable Sub PatchSCLHeader(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
        RaiseEvent StatusMessage(My.Resources.STATUS_EXPORTING_SCL_HEADER)
        Try
            Dim sclId As String = MCL.IEDDetails.SCLID
            ' Drops everything from the first "(edited)" onward, so "1.2(edited)" becomes "1.2".
            If sclId.EndsWith("(edited)") Then
                sclId = sclId.Substring(0, sclId.IndexOf("(edited)"))
            End If
            Dim version As String = MCL.IEDDetails.SCLVersion
            If version.EndsWith("(edited)") Then
                version = version.Substring(0, version.IndexOf("(edited)"))
            End If
            SCL.Header.Identifier = sclId
            SCL.Header.Version = version
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Works only on the first subnetwork and its first connected access point. The server timeout
    ''' is set even when no subnetwork exists.
    ''' </summary>
    Protected Overridable Sub PatchCommunications(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
        RaiseEvent StatusMessage(My.Resources.STATUS_EXPORTING_COMMS)
        'Patch the subnetwork name
        Dim ptrSubNet As Object = FindSubNetwork(SCL)
        If Not ptrSubNet Is Nothing Then
            With MCL.CommunicationsConfig
                ' An empty subnetwork name in the MCL keeps the existing name.
                If Not String.IsNullOrEmpty(.Subnetwork_name) Then ptrSubNet.Name = .Subnetwork_name
                'Patch the connected access point information 
                Dim ptrConnectedAP As Object = FindConnectedAP(SCL)
                If Not ptrConnectedAP Is Nothing Then
                    'PhysConn
                    If Not ptrConnectedAP.PhysConn Is Nothing Then
                        ' Only the first PhysConn is patched. FOC media gives Type "FOC" and Plug
                        ' "ST"; any other media gives "10BaseT" and "RJ45". Other P entries are
                        ' left alone.
                        For Each pc As Object In ptrConnectedAP.PhysConn(0).P
                            Dim PType As Object = pc.Type
                            If PType = "Type" Then
                                If .DefaultMedia = MCLLib.MediaType.FOC Then
                                    pc.Value = "FOC"
                                Else
                                    pc.Value = "10BaseT"
                                End If
                            ElseIf PType = "Plug" Then
                                If .DefaultMedia = MCLLib.MediaType.FOC Then
                                    pc.Value = "ST"
                                Else
                                    pc.Value = "RJ45"
                                End If
                            End If

                        Next
                    End If
                    'Address
                    If Not ptrConnectedAP.Address Is Nothing Then
                        ' Only IP, IP-SUBNET and IP-GATEWAY entries are overwritten; any other
                        ' address P type keeps its value.
                        For Each paddr As Object In ptrConnectedAP.Address.P
                            Dim PType As Object = paddr.Type
                            If PType = "IP" Then
                                paddr.Value = .Addresses.IPAddress
                            ElseIf PType = "IP-SUBNET" Then
                                paddr.Value = .Addresses.SubNetMask
                            ElseIf PType = "IP-GATEWAY" Then
                                paddr.Value = .Addresses.Gateway
                            End If
                        Next
                    End If
                End If
            End With
        End If

        Dim ptrServer As Object = FindIEDServer(Of SCLType)(SCL)
        If Not ptrServer Is Nothing Then
            ptrServer.Timeout = MCL.CommunicationsConfig.Timeout
        End If

    End Sub

    ''' <summary>
    ''' Sets the clock member of the first access point of the first IED to the configured time
    ''' server; nothing happens without an access point.
    ''' </summary>
    Protected Overridable Sub PatchSNTP(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
        RaiseEvent StatusMessage(My.Resources.STATUS_EXPORTING_SNTP)
        Dim ptrAccessPoint As Object = FindIEDAccessPoint(Of SCLType)(SCL)
        If Not ptrAccessPoint Is Nothing Then
            ptrAccessPoint.clock = MCL.SNTPConfig.Time_server
        End If

    End Sub

    Protected Overridable Sub PatchConfigurableDA(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
        ' Or does not short-circuit, so all three Definitions arrays are read and none may be
        ' Nothing.
        If MCL.Control_objects.Definitions.Length > 0 Or MCL.Measurements.Definitions.Length > 0 Or MCL.Configurable_DA.Definitions.Length > 0 Then
            RaiseEvent StatusMessage(My.Resources.STATUS_EXPORTING_CONF_DA)
            'The following are used by the code below and can be created once
            Dim tValType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tVal", True)

            'Start with the device that published the signal
            Dim ptrServer As Object = FindIEDServer(Of SCLType)(SCL)
            If Not ptrServer Is Nothing Then
                'Control objects
                For Each cc As MCLLib.cControl_object In MCL.Control_objects.Definitions
                    ' Each control object contributes two configurable attributes, each
                    ' measurement contributes four, and each generic entry contributes one; all go
                    ' through the same UpdateConfDA lookup.
                    UpdateConfDA(Of SCLType)(ptrServer, cc.ctlModel, tValType)
                    UpdateConfDA(Of SCLType)(ptrServer, cc.sboTimeout, tValType)
                Next
                'Analogue values
                For Each av As MCLLib.cMeas_object In MCL.Measurements.Definitions
                    UpdateConfDA(Of SCLType)(ptrServer, av.Range_min, tValType)
                    UpdateConfDA(Of SCLType)(ptrServer, av.Range_max, tValType)
                    UpdateConfDA(Of SCLType)(ptrServer, av.Multiplier, tValType)
                    UpdateConfDA(Of SCLType)(ptrServer, av.Deadband, tValType)
                Next
                'Other objects
                For Each cfgdata As MCLLib.cConf_DA In MCL.Configurable_DA.Definitions
                    UpdateConfDA(Of SCLType)(ptrServer, cfgdata, tValType)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each configurable dataset definition whose logical node is found, a new tDataSet is
    ''' built and appended to that node's DataSet array. Existing datasets are not replaced or
    ''' de-duplicated.
    ''' </summary>
    Protected Overridable Sub PatchDatasets(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
        If MCL.Dataset.Are_configurable AndAlso MCL.Dataset.Definitions.Length > 0 Then
            RaiseEvent StatusMessage(My.Resources.STATUS_EXPORTING_DATASETS)
            Dim cloner As New Cloner
            Dim _IEDServer As String = String.Empty
            ' _IEDServer receives the access point name, which is passed to
            ' Get_LogicalNode_signal_path below.
            Dim ptrServer As Object = FindIEDServer(Of SCLType)(SCL, _IEDServer)
            If Not ptrServer Is Nothing Then
                For Each ds As MCLLib.cDataset In MCL.Dataset.Definitions
                    Dim ptrLN As Object = FindLogicalNode(ptrServer, ds.LD_inst, ds.LN_inst)
                    If Not ptrLN Is Nothing Then
                        'Define the required types.
                        Dim tDataSetType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tDataSet", True)
                        Dim tFcdaType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tFCDA", True)
                        ' Built late-bound so that the same code produces the tDataSet type of
                        ' whichever model SCLType belongs to.
                        Dim ops As Object = Activator.CreateInstance(tDataSetType)
                        With ops
                            Dim CurrentFCDA As Integer = 0
                            .Name = ds.Name
                            If ds.FCDA_Elements.Length > 0 Then
                                ' One tFCDA slot per MCL element; CurrentFCDA tracks the slot
                                ' being filled.
                                .Items = Array.CreateInstance(tFcdaType, ds.FCDA_Elements.Length)
                                For Each o In ds.FCDA_Elements
                                    .Items(CurrentFCDA) = Activator.CreateInstance(tFcdaType)
                                    ' Splits on both "/" and ".". For example "A/B.C.D.E" gives
                                    ' [A, B, C, D, E]: A and B locate the node, C is the
                                    ' functional constraint, and D.E is the data path.
                                    Dim objs() As String = o.Split("/"c, "."c)
                                    If objs.Length >= 2 Then
                                        ' Looked up against the original IED name, because
                                        ' m_SCLLibrary was built from the unpatched input file.
                                        Dim Path As SCLLib.cPath = m_SCLLibrary.Get_LogicalNode_signal_path(m_ExistingIEDName, _IEDServer, objs(0), objs(1))
                                        If Path Is Nothing Then Continue For
                                        With .Items(CurrentFCDA)
                                            .ldInst = Path.LD.Inst
                                            .prefix = Path.LN.Prefix
                                            .lnClass = Path.LN.lnClass
                                            .lnInst = Path.LN.Inst
                                            ' With only two parts, the FCDA gets its ldInst,
                                            ' prefix, lnClass and lnInst but no fc, doName or
                                            ' daName.
                                            If objs.Length >= 3 Then
                                                .fc = GetFCEnumeratedValue(objs(2))
                                                Path.FC = objs(2)
                                                ' Builds the full dotted path on the library path
                                                ' object so the library can say whether it ends at a
                                                ' basic type; for [A, B, C, D, E] this appends
                                                ' "D.E".
                                                For i As Integer = 3 To objs.Length - 1
                                                    Path.DOName &= IIf(String.IsNullOrEmpty(Path.DOName), "", ".") & objs(i)
                                                Next

                                                ' For a basic type, the last part becomes daName and
                                                ' the rest doName: "D.E" gives doName "D" and daName
                                                ' "E". Otherwise the whole path is the doName.
                                                If m_SCLLibrary.Is_ObjRef_a_basic_datatype(m_ExistingIEDName, Path) Then
                                                    For i As Integer = 3 To objs.Length - 2
                                                        .doName &= IIf(String.IsNullOrEmpty(.doName), "", ".") & objs(i)
                                                    Next
                                                    .daName = objs(objs.Length - 1)
                                                Else
                                                    .doName = Path.DOName
                                                End If

                                            End If
                                        End With

                                    End If
                                    CurrentFCDA += 1
                                Next
                            End If
                        End With
                        'Does the collection exist in SCL
                        If ptrLN.DataSet Is Nothing Then
                            ' Creates a one-element array of the model's tDataSet type when the
                            ' node has none; otherwise it grows the existing array by one.
                            ptrLN.DataSet = Array.CreateInstance(tDataSetType, 1)
                        Else
                            Array.Resize(ptrLN.DataSet, ptrLN.DataSet.Length + 1)
                        End If
                        ' Stores a copy made by the cloner in the last slot, not the built
                        ' instance itself.
                        ptrLN.DataSet(ptrLN.DataSet.Length - 1) = cloner.Create_copy(ops)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one ExtRef per mapped signal to the Inputs of the destination logical node, creating
    ''' Inputs and the ExtRef array when they are missing. Signals whose source path does not split
    ''' into exactly four parts, or whose node is not found, are skipped.
    ''' </summary>
    Protected Overridable Sub PatchExternalBinding(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
        If MCL.ExternalBinding.Mapped_signals.Length > 0 Then
            RaiseEvent StatusMessage(My.Resources.STATUS_EXPORTING_EXTREF)

            'The following are used by the code below and can be created once
            Dim tInputsType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tInputs", True)
            Dim tExtRefType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tExtRef", True)
            'Create an MCL instance for helper functions
            Dim MCLHelper As New MCLLib.cMCL(Nothing)
            'Start with the device that published the signal
            Dim _IEDServer As String = String.Empty
            Dim ptrServer As Object = FindIEDServer(Of SCLType)(SCL, _IEDServer)
            If Not ptrServer Is Nothing Then
                For Each sig As MCLLib.cSignal In MCL.ExternalBinding.Mapped_signals
                    ' The source path is backslash-separated: IED name, logical device instance,
                    ' logical node text, then the dotted data path.
                    Dim dest() As String = sig.SrcPath.Split("\")
                    If dest.Length = 4 Then
                        Dim ptrLN As Object = FindLogicalNode(ptrServer, sig.DestPath_LD, sig.DestPath_LN)
                        If Not ptrLN Is Nothing Then
                            'Create a Input object if one is not defined
                            If ptrLN.Inputs Is Nothing Then ptrLN.Inputs = Activator.CreateInstance(tInputsType)
                            With ptrLN.Inputs
                                'If there is not extref create an array and ExtRef object
                                If .ExtRef Is Nothing Then
                                    ' New ExtRefs are always added at the end, so entries already
                                    ' present in the input file keep their positions.
                                    .ExtRef = Array.CreateInstance(tExtRefType, (1))

                                Else
                                    Array.Resize(.ExtRef, .ExtRef.Length + 1)

                                End If
                                .ExtRef(.ExtRef.Length - 1) = Activator.CreateInstance(tExtRefType)
                                With .ExtRef(.ExtRef.Length - 1)
                                    'In theory any priority of soucres is possible here simply mimic the existing MCL functionality for source
                                    .intAddr = sig.DestPath_DA
                                    ' intAddr set above is the value RemoveUnusedExtRefs later
                                    ' compares with DestPath_DA.
                                    .IEDName = dest(0)
                                    .ldInst = dest(1)
                                    ' The three patterns split node text such as "XYZPTOC12" into
                                    ' prefix "XYZ", lnClass "PTOC" and lnInst "12". "PTOC1" gives
                                    ' an empty prefix, "PTOC" and "1".
                                    Dim _prefixPattern As Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\w+(?=[A-Z]{4}[0-9])")
                                    Dim _lnClassPattern As Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[A-Z]{4}(?=[0-9])")
                                    Dim _lnInstPattern As Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(?<=[A-Z]{4})[0-9]+")
                                    .prefix = IIf(_prefixPattern.Match(dest(2)).Success, _prefixPattern.Match(dest(2)).Value, String.Empty)
                                    .lnClass = IIf(_lnClassPattern.Match(dest(2)).Success, _lnClassPattern.Match(dest(2)).Value, String.Empty)
                                    .lnInst = IIf(_lnInstPattern.Match(dest(2)).Success, _lnInstPattern.Match(dest(2)).Value, String.Empty)
                                    ' "LLN0" has only three letters before its digit, so the
                                    ' lnClass pattern fails and the name is assigned directly;
                                    ' lnInst stays empty.
                                    If String.IsNullOrEmpty(.lnClass) AndAlso dest(2).Equals("LLN0") Then
                                        .lnClass = dest(2)
                                    End If

                                    ' A complex type keeps the whole dotted path as doName;
                                    ' otherwise "Op.general" becomes doName "Op" and daName
                                    ' "general".
                                    If MCLHelper.Is_complex_datatype(sig.DataType) Then
                                        .doName = dest(3)
                                    Else
                                        'Limit the name to a single object
                                        Dim doArray() As String = dest(3).Split(".")
                                        'Now add the doNames together
                                        For n As Integer = 0 To doArray.Length - 2
                                            ' Joins every part except the last with dots; a
                                            ' single-part path leaves doName unset and puts the
                                            ' whole text in daName.
                                            .doName &= IIf(String.IsNullOrEmpty(.doName), "", ".") & doArray(n)
                                        Next
                                        .daName = doArray(doArray.Length - 1)
                                    End If

                                End With
                            End With
                        End If
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' For each publishing service, updates the matching GSE entry on the first connected access
    ''' point and the matching GSEControl on its LN0. Entries with no match are left unchanged and
    ''' no new ones are created.
    ''' </summary>
    Protected Overridable Sub PatchPublishing(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
        If MCL.Publishing.Services.Length > 0 Then
            RaiseEvent StatusMessage(My.Resources.STATUS_EXPORTING_PUBLISHING)

            'The following are used by the code below and can be created once
            Dim tLN0Type As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".LN0", True)
            Dim tGSEControlTypeEnum As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tGSEControlTypeEnum", True)


            'Start with the device that published the signal
            Dim _IEDServer As String = String.Empty
            Dim ptrServer As Object = FindIEDServer(Of SCLType)(SCL, _IEDServer)
            Dim ptrConnectedAP As Object = FindConnectedAP(SCL)
            ' If either the connected access point or the server is missing, no service is
            ' processed at all.
            If (ptrConnectedAP Is Nothing Or ptrServer Is Nothing) Then Exit Sub
            For Each service In MCL.Publishing.Services
                For Each gse In ptrConnectedAP.GSE
                    ' The GSE is identified by ldInst and cbName joined with a backslash, and this
                    ' must equal the service's communications control block reference exactly.
                    If Object.Equals(gse.ldInst & "\" & gse.cbName, service.SCL_Communications_ControlBlock_ref) Then
                        gse.MinTime.Value = service.MinTime
                        gse.MaxTime.Value = service.MaxTime
                        ' MinTime and MaxTime are still written when a matching GSE has no
                        ' Address; only the address update is skipped.
                        If gse.Address Is Nothing Then Exit For
                        For Each a In gse.Address
                            Select Case a.Type
                                Case "MAC-Address"
                                    a.Value = service.MACAddress
                                Case "APPID"
                                    ' APPID is written as hex padded to four digits, so 10 becomes
                                    ' "000A" and 4097 becomes "1001". VLAN-ID below is padded to
                                    ' three digits, so 5 becomes "005".
                                    a.Value = Hex(service.AppID).PadLeft(4, "0")
                                Case "VLAN-ID"
                                    a.Value = Hex(service.VLANIdentifier).PadLeft(3, "0")
                                Case "VLAN-PRIORITY"
                                    a.Value = service.VLANPriority.ToString
                            End Select
                        Next
                        Exit For
                    End If
                Next
                ' The control block location must contain at least two backslash-separated parts:
                ' the logical device instance and the logical node name.
                Dim locs() As String = service.SCL_ControlBlock_Location.Split(CChar("\"))
                Dim ptrLN As Object = FindLogicalNode(ptrServer, locs(0), locs(1))
                If Not ptrLN Is Nothing Then
                    ' GSEControl exists only on LN0, so a service located on any other
                    ' node is skipped and the next service is processed.
                    If ptrLN.GetType IsNot tLN0Type Then Continue For
                    If Not ptrLN.GSEControl Is Nothing Then
                        For Each cb In ptrLN.GSEControl
                            If Object.Equals(cb.Name, service.ControlBlock_Name) Then
                                cb.appID = service.GoID
                                cb.confRev = service.ConfRev
                                ' Keeps only the text after the last "$", so "X$DS1" becomes
                                ' "DS1". A value without "$" is kept whole, because LastIndexOf
                                ' returns -1.
                                cb.datSet = service.DataSet.Substring(service.DataSet.LastIndexOf("$") + 1)
                                ' The MCL type is converted by its name into the model's own enum;
                                ' a name absent from that enum raises an exception, which
                                ' EncodeMCLDataIntoSCL catches.
                                cb.Type = [Enum].Parse(tGSEControlTypeEnum, service.Type.ToString)
                                Exit For
                            End If
                        Next
                    End If
                End If

            Next

        End If

    End Sub
    ''' <summary>
    ''' Updates existing ReportControl entries matched by name on the given logical node; report
    ''' control blocks absent from the SCL are not created.
    ''' </summary>
    Protected Overridable Sub PatchReportControlBlocks(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
        If MCL.ReportControlBlock.Definitions.Length > 0 AndAlso MCL.ReportControlBlock.Are_configurable Then
            RaiseEvent StatusMessage(My.Resources.STATUS_EXPORTING_RCB)

            'Start with the device that published the signal
            Dim ptrServer As Object = FindIEDServer(Of SCLType)(SCL)
            If Not ptrServer Is Nothing Then
                For Each rcb As MCLLib.cReport_Control_Block In MCL.ReportControlBlock.Definitions
                    Dim ptrLN As Object = FindLogicalNode(ptrServer, rcb.LD_inst, rcb.LN_inst)
                    If Not ptrLN Is Nothing AndAlso Not ptrLN.ReportControl Is Nothing Then
                        For Each r In ptrLN.ReportControl
                            If Object.Equals(r.Name, rcb.Name) Then
                                r.confRev = rcb.ConfRev
                                ' Same "$" stripping as for GSEControl datSet.
                                r.datSet = rcb.Dataset.Substring(rcb.Dataset.LastIndexOf("$") + 1)
                                r.rptID = rcb.Report_id
                                ' BufTime and IntgPd are overwritten only when the MCL has a
                                ' value, so otherwise the SCL values are kept.
                                If rcb.BufTime.HasValue Then r.BufTime = rcb.BufTime
                                If rcb.IntgPd.HasValue Then r.IntgPd = rcb.IntgPd
                                If Not rcb.Trigger_options Is Nothing Then PathReportControlTriggerOptions(Of SCLType)(rcb.Trigger_options, r)
                                If Not rcb.Option_fields Is Nothing Then PathReportControlOptionalFields(Of SCLType)(rcb.Option_fields, r)
                                Exit For
                            End If
                        Next
                    End If

                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies each optional-field flag that the MCL defines onto the report control's OptFields,
    ''' leaving undefined flags as they are in the SCL.
    ''' </summary>
    Protected Sub PathReportControlOptionalFields(Of SCLType)(ByVal option_fields As MCLLib.cReport_Opt_fields, ByVal reportCtrl As Object)
        ' A missing OptFields is created only for the two known processor models, chosen by
        ' comparing SCLType.
        If reportCtrl.OptFields Is Nothing Then
            If GetType(SCLType) Is GetType(CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.SCL) Then
                reportCtrl.OptFields = New CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.OptFields()
            ElseIf GetType(SCLType) Is GetType(CIDLib.SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.SCL) Then
                reportCtrl.OptFields = New CIDLib.SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.OptFields()
            End If
        End If


        ' Each flag is copied only when the MCL value is not Nothing, so a partly filled MCL
        ' record changes just those flags.
        If Not option_fields.Buffer_overflow_included Is Nothing Then reportCtrl.OptFields.BufOvfl = option_fields.Buffer_overflow_included
        If Not option_fields.Config_revision_included Is Nothing Then reportCtrl.OptFields.ConfigRef = option_fields.Config_revision_included
        If Not option_fields.DataRef_included Is Nothing Then reportCtrl.OptFields.DataRef = option_fields.DataRef_included
        If Not option_fields.Dataset_included Is Nothing Then reportCtrl.OptFields.DataSet = option_fields.Dataset_included
        If Not option_fields.EntryID_included Is Nothing Then reportCtrl.OptFields.EntryID = option_fields.EntryID_included
        If Not option_fields.Reason_code_included Is Nothing Then reportCtrl.OptFields.ReasonCode = option_fields.Reason_code_included
        If Not option_fields.Seq_num_included Is Nothing Then reportCtrl.OptFields.SeqNum = option_fields.Seq_num_included
        If Not option_fields.Timestamp_included Is Nothing Then reportCtrl.OptFields.TimeStamp = option_fields.Timestamp_included

    End Sub
    ''' <summary>
    ''' Works like PathReportControlOptionalFields but for trigger options, creating TrgOps for the
    ''' two known models when it is missing.
    ''' </summary>
    Protected Sub PathReportControlTriggerOptions(Of SCLType)(ByVal trigger_options As MCLLib.cReport_Trig_ops, ByVal reportCtrl As Object)
        If reportCtrl.TrgOps Is Nothing Then
            If GetType(SCLType) Is GetType(CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.SCL) Then
                reportCtrl.TrgOps = New CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tTrgOps()
            ElseIf GetType(SCLType) Is GetType(CIDLib.SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.SCL) Then
                reportCtrl.TrgOps = New CIDLib.SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.tTrgOps()
            End If
        End If
        If Not trigger_options.Data_change Is Nothing Then reportCtrl.TrgOps.Dchg = trigger_options.Data_change
        If Not trigger_options.Data_update Is Nothing Then reportCtrl.TrgOps.Dupd = trigger_options.Data_update
        If Not trigger_options.General_interrogation Is Nothing Then reportCtrl.TrgOps.Gi = trigger_options.General_interrogation
        If Not trigger_options.Integrity_period Is Nothing Then reportCtrl.TrgOps.Period = trigger_options.Integrity_period
        If Not trigger_options.Quality_change Is Nothing Then reportCtrl.TrgOps.Qchg = trigger_options.Quality_change

    End Sub


    ''' <summary>
    ''' Writes one configurable value into the matching DAI of the server's data model. Only the
    ''' first logical device whose Inst equals DA_LD is searched, and the loop ends there whether or
    ''' not the DAI is found.
    ''' </summary>
    Protected Overridable Sub UpdateConfDA(Of SCLType)(ByRef Server As Object, ByVal DA As MCLLib.cConf_DA, ByVal tVals As Type)
        For Each ld As Object In Server.LDevice
            If Object.Equals(ld.Inst, DA.DA_LD) Then
                'Find the object.  Note any publisher instance that matches the logical node name can be used.
                Dim dai As Object = Nothing
                Dim scl_prefix As String = String.Empty
                Dim scl_instClass As String = String.Empty
                Dim scl_inst As String = String.Empty
                ' LLN0 is looked up on LN0; any other name is matched against Prefix, LnClass and
                ' Inst joined, so an empty prefix, "MMXU" and 1 give "MMXU1".
                If String.Equals(DA.DA_LN, "LLN0") Then
                    dai = FindDAI(Of SCLType)(ld.LN0, DA.Name)
                    scl_instClass = "LLN0"
                Else
                    For Each ln In ld.LN
                        If String.Equals(ln.Prefix & ln.LnClass & ln.Inst.ToString, DA.DA_LN) Then
                            dai = FindDAI(Of SCLType)(ln, DA.Name)
                            scl_prefix = ln.Prefix
                            scl_instClass = ln.LnClass
                            scl_inst = ln.Inst.ToString
                            Exit For
                        End If
                    Next
                End If

                'Found the the object in whcih the da is contained and process any conf data defined
                If dai Is Nothing Then Exit For
                ' The path is built from the node found in the model so that the library can
                ' report the attribute's type for the original IED.
                Dim Path As New SCLLib.cPath
                Path.LD.Inst = DA.DA_LD
                Path.LN.Prefix = scl_prefix
                Path.LN.lnClass = scl_instClass
                Path.LN.Inst = scl_inst
                Path.FC = DA.DA_FC
                'The MCL Path formats this differently the DOName is really just one part.
                Path.DOName = DA.Name
                'For anything that is not a basic data type we need to append the objects to dataattribute this is done in ResolveRref()

                'Get the required value
                Dim DAValue As String = DA.Value.ToString
                Dim DAType As String = String.Empty
                ' DAType is filled through the ByRef argument; if the library sets it to a
                ' non-empty name, the value is converted below.
                m_SCLLibrary.GetDataElementType(m_ExistingIEDName, Path, DAType)
                ' The raw value must then convert to Integer, and the library's text for that
                ' number replaces the ToString form.
                If Not String.IsNullOrEmpty(DAType) Then DAValue = m_SCLLibrary.DetermineEnumerationValue(DAType, CInt(DA.Value))

                'Create a tval instance if one is not defined
                If dai.Val Is Nothing Then
                    ' A DAI without values gets a single tVal holding the new value; otherwise
                    ' every existing Val entry is overwritten with the same value.
                    dai.Val = Array.CreateInstance(tVals, 1)
                    dai.Val(0) = Activator.CreateInstance(tVals)
                    dai.Val(0).Value = DAValue
                Else
                    For Each value In dai.Val
                        value.Value = DAValue
                    Next
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first subnetwork, or Nothing when there is none; Communication itself must not
    ''' be Nothing.
    ''' </summary>
    Protected Overridable Function FindSubNetwork(ByRef SCL As Object) As Object
        Return If(SCL.Communication.SubNetwork Is Nothing, Nothing, SCL.Communication.SubNetwork(0))
    End Function
    ''' <summary>
    ''' Returns the first connected access point of the first subnetwork, or Nothing if either is
    ''' missing.
    ''' </summary>
    Protected Overridable Function FindConnectedAP(ByRef SCL As Object) As Object
        Dim ptrSubnet As Object = FindSubNetwork(SCL)
        Return If(Not ptrSubnet Is Nothing AndAlso Not ptrSubnet.ConnectedAP Is Nothing, ptrSubnet.ConnectedAP(0), Nothing)
    End Function
    ''' <summary>
    ''' Returns the first access point of the first IED and writes its name to the optional ByRef
    ''' argument; when it returns Nothing, the argument is left unchanged.
    ''' </summary>
    Protected Overridable Function FindIEDAccessPoint(Of SCLType)(ByRef SCL As Object, Optional ByRef AccessPoint As String = "") As Object
        If Not SCL.IED Is Nothing AndAlso Not SCL.IED(0).AccessPoint Is Nothing Then
            AccessPoint = SCL.IED(0).AccessPoint(0).Name
            Return SCL.IED(0).AccessPoint(0)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns the server of the first access point of the first IED, passing the access point name
    ''' back through AccessPoint.
    ''' </summary>
    Protected Overridable Function FindIEDServer(Of SCLType)(ByRef SCL As Object, Optional ByRef AccessPoint As String = "") As Object
        Dim ptrAccessPoint As Object = FindIEDAccessPoint(Of SCLType)(SCL, AccessPoint)
        Return If(Not ptrAccessPoint Is Nothing AndAlso Not ptrAccessPoint.Server Is Nothing, ptrAccessPoint.Server, Nothing)
    End Function
    ''' <summary>
    ''' An empty LDInst matches every logical device, so the first device holding the requested node
    ''' wins. For "LLN0", LN0 of the first matching device is returned without checking other
    ''' devices.
    ''' </summary>
    Protected Overridable Function FindLogicalNode(ByRef Server As Object, ByVal LDInst As String, ByVal LNInst As String) As Object
        If Server.LDevice Is Nothing Then Return Nothing
        For Each ld In Server.LDevice
            If Object.Equals(ld.inst, LDInst) OrElse String.IsNullOrEmpty(LDInst) Then
                If String.Equals(LNInst, "LLN0") Then
                    Return ld.LN0
                Else
                    If Not ld.LN Is Nothing Then
                        For Each ln In ld.LN
                            ' Matched against Prefix, lnClass and Inst joined as text, the same
                            ' form UpdateConfDA uses; a device without a match lets the search
                            ' move on to the next device.
                            If String.Equals(ln.Prefix & ln.lnClass & ln.Inst.ToString, LNInst) Then Return ln
                        Next
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Splits the dotted name and returns the first DAI found under any DOI of the node, in
    ''' document order; Nothing if none matches.
    ''' </summary>
    Protected Overridable Function FindDAI(Of SCLType)(ByRef LN As Object, ByVal Name As String) As Object
        Dim objectNames() As String = Name.Split(".")
        'Find the top level object that matches this name
        Dim RVal As Object = Nothing
        For Each DOI In LN.DOI
            RVal = ScanForDAI(Of SCLType)(DOI, objectNames)
            If Not RVal Is Nothing Then Exit For
        Next
        Return RVal
    End Function
    ''' <summary>
    ''' Walks a DOI or SDI tree one name part at a time: a DOI or SDI must match the current head
    ''' name, and any other element, such as a DAI, matches when its name equals the head. For
    ''' "Mod.stVal", a DOI named Mod reduces the list to [stVal], and a DAI named stVal is returned.
    ''' </summary>
    Protected Overridable Function ScanForDAI(Of SCLType)(ByRef Obj As Object, ByVal ObjectNames() As String) As Object
        Dim RVal As Object = Nothing
        Dim tDOIType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tDOI", True)
        Dim tSDIType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tSDI", True)
        If Obj.GetType Is tDOIType Or Obj.GetType Is tSDIType Then
            If Object.Equals(Obj.Name, ObjectNames(0)) Then
                'Strip off the first name as this obviously matches
                ObjectNames = CType(ObjectNames.Clone(), String())
                Array.Reverse(ObjectNames)
                Array.Resize(ObjectNames, ObjectNames.Length - 1)
                Array.Reverse(ObjectNames)
                'Scan through each dai to find it
                If Not Obj.DAI Is Nothing Then
                    For Each dai In Obj.DAI
                        RVal = ScanForDAI(Of SCLType)(dai, ObjectNames)
                        If Not RVal Is Nothing Then Return RVal

                    Next
                End If
                'Scan through each submember
                If Not Obj.SDI Is Nothing Then
                    For Each sdi In Obj.SDI
                        RVal = ScanForDAI(Of SCLType)(sdi, ObjectNames)
                        If Not RVal Is Nothing Then Return RVal

                    Next
                End If
                'If nothing has been found that that's a wrap
                Return Nothing
            Else
                'If this is a doi and not our object there is no need to scan further
                Return Nothing
            End If
        Else
            If Object.Equals(Obj.Name, ObjectNames(0)) Then
                Return Obj
            Else
                Return Nothing
            End If
        End If
    End Function
    Protected Overridable Function FindPvtValue(Of SCLType)(ByVal PvtElms As Object, ByVal PvtType As String) As String
        Dim RVal As String = ""
        ' The "[]" suffix resolves the array type, so only an exact tPrivate array from SCLType's
        ' model is searched.
        Dim tPvtList As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tPrivate[]", True)
        If Not PvtElms Is Nothing AndAlso PvtElms.GetType Is tPvtList Then
            For Each pvt As Object In PvtElms
                ' Returns the text of the first private element whose Type equals PvtType, or an
                ' empty string when none matches or the input is not such an array.
                If pvt.Type = PvtType Then
                    RVal = Convert.ToString(pvt.Text)
                    Exit For
                End If
            Next
        End If
        Return RVal
    End Function
    ''' <summary>
    ''' A derived class cannot raise an event declared in its base class, so subclasses use this to
    ''' send status messages.
    ''' </summary>
    Protected Overridable Sub RaiseStatusMessageEvent(ByVal Msg As String)
        RaiseEvent StatusMessage(Msg)
    End Sub
    ''' <summary>
    ''' Called second in PatchMCLDataIntoSCL, after the original IED and access point names have
    ''' been recorded.
    ''' </summary>
    Protected MustOverride Sub PatchIEDName(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)
    ''' <summary>
    ''' PatchDatasets uses this to turn the functional-constraint text from a dataset element into
    ''' the model's fc value.
    ''' </summary>
    Protected MustOverride Function GetFCEnumeratedValue(ByVal FC As String) As Object
#End Region

End Class

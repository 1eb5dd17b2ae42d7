' Writes the external-binding part of an MCL model into an SCL object tree, looking up the element
' types by reflection in the namespace of the generic SCL type. For each mapped GOOSE signal it
' finds the destination logical node on the IED server. It then reuses or appends an ExtRef keyed
' by the destination attribute and fills in the source address, parsed from the signal's
' backslash-separated path and its GOOSE identifier. Signals bound to the virtual-input,
' unique-control and analog-input nodes are also grouped and handed, in that order, to
' PatchOtherExtBndDetails. When sampled-value subscribing is configured, the merging-unit Privates
' and SMV ExtRefs in each publishing control block's LN0 are rewritten by position from the
' subscription lists, and any collected m_Report entries are written to a temporary file the user
' may open in Notepad.
Option Strict Off
Option Explicit On
Imports SCLLib
Imports MCLLib

Imports CIDLib.SCL_DATA_MODEL.My.Resources
Imports gMsgBox
Imports System.Text

Namespace SCL_Processor3_1
Partial Public Class cSCLExport3_1
    Inherits cSclMCL

    ''' <summary>
    ''' SCL is used late-bound, which Option Strict Off allows, so members such as Inputs and ExtRef
    ''' are reached on Object. SCLType only supplies the assembly and namespace in which tInputs,
    ''' tExtRef and tLN0 are looked up. Nothing is written, and no report is shown, when no IED
    ''' server is found.
    ''' </summary>
    Protected Overrides Sub PatchExternalBinding(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)

        RaiseStatusMessageEvent(STATUS_EXPORTING_EXTREF)
        m_LastProcessedSection = "External Binding"

        Dim DefualtIEDName As String = [String].Empty
        Dim iedSRV As Object = FindIEDServer(Of SCLType)(SCL, DefualtIEDName)

        If IsNothing(iedSRV) = False Then

            ' Only the first IED in the summary is used to build the three bindable LN paths. An
            ' empty summary skips the whole export, including the report.
            Dim IEDSUM() As SCLLib.cIEDIdentification = Me.m_SCLLibrary.GenerateIEDSummary
            If IEDSUM.Length >= 1 Then

                ' The VI, OrdRun and ANI node paths are built once here and reused below as the
                ' targets passed to PatchOtherExtBndDetails.
                Dim strVI_LN_Path As String = Me.m_SCLLibrary.BuildBindableTypeLNName(IEDSUM(0).IEDName, IEDSUM(0).APName, "VI")
                Dim strUnqCtrl_LN_Path As String = Me.m_SCLLibrary.BuildBindableTypeLNName(IEDSUM(0).IEDName, IEDSUM(0).APName, "OrdRun")

                Dim strANI_LN_Path As String = Me.m_SCLLibrary.BuildBindableTypeLNName(IEDSUM(0).IEDName, IEDSUM(0).APName, "ANI")

                Dim CROB_VI_LN As Object = FindLogicalNode(iedSRV, String.Empty, strVI_LN_Path)
                Dim CROB_UnqCtrl_LN As Object = FindLogicalNode(iedSRV, String.Empty, strUnqCtrl_LN_Path)
                Dim CROB_ANI_LN As Object = FindLogicalNode(iedSRV, String.Empty, strANI_LN_Path)


                ' These lists are filled by the signal loop and passed on even when empty, because
                ' the PatchOtherExtBndDetails calls run whether or not any signals were mapped.
                Dim VI_SignalList As New List(Of cSignal)
                Dim UnqCtrl_SignalList As New List(Of cSignal)
                Dim ANI_SignalList As New List(Of cSignal)

                If MCL.ExternalBinding.Mapped_signals.Length > 0 Then

                    ' With throwOnError True, GetType raises an exception instead of returning
                    ' Nothing if the schema namespace has no tInputs or tExtRef.
                    Dim objInputs As System.Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tInputs", True)
                    Dim objExtRef As System.Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tExtRef", True)
                    ' Used only to ask whether a signal's data type is complex, which decides how
                    ' the DO/DA path is split.
                    Dim MCL_Analyser As New cMCL(Nothing)

                    For Each item In MCL.ExternalBinding.Mapped_signals

                        ' SrcPath is expected to hold four backslash-separated parts: sending IED
                        ' name, LD instance, full LN name and DO/DA path, as in
                        ' IED1\CTRL\MyPTOC1\Op.general. Any other count skips the ExtRef, but the
                        ' signal is still sorted into the lists below.
                        Dim sSendingDetails() As String = item.SrcPath.Split("\")
                        If sSendingDetails.Length = 4 Then

                            ' A signal whose destination LD/LN is not on the IED server gets no
                            ' ExtRef.
                            Dim SCLLN As Object = FindLogicalNode(iedSRV, item.DestPath_LD, item.DestPath_LN)

                            Dim SCL_ExtRef As tExtRef = Nothing
                            If IsNothing(SCLLN) = False Then
                                ' Inputs is created on demand so that the first ExtRef of a node
                                ' can be added.
                                If IsNothing(SCLLN.Inputs) Then
                                    SCLLN.Inputs = Activator.CreateInstance(objInputs)
                                End If

                                ' A node with no ExtRef array gets a one-element array holding a
                                ' new tExtRef.
                                If IsNothing(SCLLN.Inputs.ExtRef) Then
                                    SCLLN.Inputs.ExtRef = Array.CreateInstance(objExtRef, 1)
                                    SCLLN.Inputs.ExtRef(SCLLN.Inputs.ExtRef.Length - 1) = Activator.CreateInstance(objExtRef)
                                    SCL_ExtRef = SCLLN.Inputs.ExtRef(SCLLN.Inputs.ExtRef.Length - 1)
                                Else

                                    ' Looks for an ExtRef already bound to this destination
                                    ' attribute, so that exporting again updates it instead of
                                    ' adding a duplicate. If several match, the last one wins.
                                    For Each INREF In SCLLN.Inputs.ExtRef

                                        If Object.Equals(INREF.intAddr, item.DestPath_DA) Then
                                            SCL_ExtRef = INREF
                                        End If
                                    Next

                                    If IsNothing(SCL_ExtRef) Then

                                        ' Grows ExtRef by one while keeping the existing entries,
                                        ' then fills the new last slot with a fresh tExtRef.
                                        Array.Resize(SCLLN.Inputs.ExtRef, SCLLN.Inputs.ExtRef.Length + 1)
                                        SCLLN.Inputs.ExtRef(SCLLN.Inputs.ExtRef.Length - 1) = Activator.CreateInstance(objExtRef)
                                        SCL_ExtRef = SCLLN.Inputs.ExtRef(SCLLN.Inputs.ExtRef.Length - 1)
                                    End If
                                End If

                                With SCL_ExtRef

                                    ' intAddr holds the destination attribute and is the key
                                    ' matched by the search above.
                                    .intAddr = item.DestPath_DA

                                    .iedName = sSendingDetails(0)
                                    .ldInst = sSendingDetails(1)

                                    ' The prefix pattern takes the word characters in front of
                                    ' four capitals followed by a digit, and the class pattern
                                    ' takes those four capitals. For MyPTOC12 this gives prefix
                                    ' My, lnClass PTOC and, once both are removed, lnInst 12.
                                    ' XCBR1 gives an empty prefix, because the prefix pattern
                                    ' needs at least one character before the class.
                                    Dim regexObj As New System.Text.RegularExpressions.Regex("\w+(?=[A-Z]{4}[0-9])")
                                    Dim regexObj_lnClass As New System.Text.RegularExpressions.Regex("[A-Z]{4}(?=[0-9])")
                                    .prefix = IIf(regexObj.Match(sSendingDetails(2)).Success, regexObj.Match(sSendingDetails(2)).Value, String.Empty)

                                    'since all the other inputs must be GOOSE, prefixes do not contain "_" or "."
                                    'if ln inst is greater an 9 then LNType and Inst get stuck together
                                    Dim StartValue = sSendingDetails(2).Remove(0, .prefix.Length)

                                    .lnClass = IIf(regexObj_lnClass.Match(StartValue).Success, regexObj_lnClass.Match(StartValue).Value, String.Empty)
                                    .lnInst = StartValue.Remove(0, .lnClass.Length)

                                    ' LLN0 has only three capitals before its digit, so neither
                                    ' pattern matches and lnInst would hold the whole name. This
                                    ' case moves the name into lnClass and clears prefix and
                                    ' lnInst.
                                    If [String].IsNullOrEmpty(.lnClass) AndAlso sSendingDetails(2).Equals("LLN0") Then
                                        .lnClass = sSendingDetails(2)
                                        .prefix = String.Empty
                                        .lnInst = String.Empty
                                    End If

                                    ' Every ExtRef written in this loop is marked as GOOSE, and
                                    ' srcCBName takes the GOOSE control block name.
                                    .serviceType = tServiceType.GOOSE
                                    .srcCBName = item.GoName


                                    ' A GoID containing a dollar sign is read as IED and LD,
                                    ' slash, LN, then the rest. For IED1CTRL/LLN0$GO$gcb1 with
                                    ' sending IED IED1, srcLNClass becomes LLN0 and srcLDInst
                                    ' becomes CTRL. With no slash before the first dollar sign,
                                    ' neither field is set.
                                    If item.GoID.Contains("$") Then
                                        Dim GoIDSplitList() As String = item.GoID.Split("$")
                                        If GoIDSplitList.Length > 0 Then
                                            Dim GOIDSplit = GoIDSplitList(0).Split("/")
                                            If GOIDSplit.Length > 1 Then
                                                .srcLNClass = GOIDSplit(1)
                                                ' Replace removes every occurrence of the sending
                                                ' IED name, not only a leading one.
                                                .srcLDInst = Replace(GOIDSplit(0), sSendingDetails(0), "")
                                            End If
                                        End If
                                    Else
                                        ' A GoID without a dollar sign falls back to LLN0 and the
                                        ' signal's own SrcLDInst.
                                        .srcLNClass = "LLN0"
                                        .srcLDInst = item.SrcLDInst

                                    End If

                                    ' For complex data types the whole fourth path part becomes
                                    ' doName, and daName is not touched.
                                    If MCL_Analyser.Is_complex_datatype(item.DataType) Then
                                        .doName = sSendingDetails(3)

                                    Else
                                        ' A simple-type path is split on dots. Two parts, such as
                                        ' Pos.stVal, give doName Pos and daName stVal. Three or
                                        ' more, such as A.phsA.cVal.mag, keep the first two in
                                        ' doName (A.phsA) and join the rest into daName
                                        ' (cVal.mag).
                                        Dim DaSplit() As String = sSendingDetails(3).Split(".")
                                        Dim DoSplit As Integer = DaSplit.Length - 1
                                        .doName = DaSplit(0)
                                        If DoSplit > 1 Then
                                            .doName &= "." & DaSplit(1)
                                            .daName = String.Empty


                                            ' The first appended segment gets no leading dot
                                            ' because daName was just reset to empty.
                                            For IntCounter = 2 To DoSplit
                                                .daName &= IIf([String].IsNullOrEmpty(.daName), "", ".") & DaSplit(IntCounter)
                                            Next
                                        Else
                                            ' With a single segment DoSplit is 0, so daName gets
                                            ' the same text as doName.
                                            .daName = DaSplit(DoSplit)

                                        End If
                                    End If
                                End With

                            End If

                        End If

                        ' The destination LN is compared with the model's VI, unique-control and
                        ' analog-input node names. A signal that matches none of them is bound
                        ' only through its ExtRef above.
                        If item.DestPath_LN.Equals(MCL.GetVirtualInputsLN()) Then
                            VI_SignalList.Add(item)
                        ElseIf item.DestPath_LN.Equals(MCL.GetUnqCtrlLN()) Then
                            UnqCtrl_SignalList.Add(item)
                        ElseIf item.DestPath_LN.Equals(MCL.GetAnalogInputsLN()) Then
                            ANI_SignalList.Add(item)
                        End If


                    Next
                End If

                ' Called in a fixed order (VI, unique control, analog inputs), each with its own
                ' status message, LN path and a short name string passed through as given.
                PatchOtherExtBndDetails(Of SCLType)(STATUS_EXPORTING_VI, VI_SignalList, strVI_LN_Path, "VIP", SCL)

                PatchOtherExtBndDetails(Of SCLType)(STATUS_EXPORTING_UNQCTRL, UnqCtrl_SignalList, strUnqCtrl_LN_Path, "OrdRun", SCL)

                PatchOtherExtBndDetails(Of SCLType)(STATUS_EXPORTING_ANI, ANI_SignalList, strANI_LN_Path, "AnIP", SCL)


                ' And, not AndAlso, so both operands are evaluated. Sampled values are processed
                ' only when PBSupported is set and a subscription model exists.
                If MCL.IEDDetails.PBSupported And (MCL.SampleValueSubscribing Is Nothing) = False Then

                    'Map from services
                    Dim objLN0 As System.Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tLN0", True)
                    For Each serv In MCL.Publishing.Services

                        ' SCL_ControlBlock_Location is read as LD\LN, and the node found there is
                        ' the one whose inputs are rewritten.
                        Dim SCBSPLIT = serv.SCL_ControlBlock_Location.Split("\")
                        Dim SCBLocation = FindLogicalNode(iedSRV, SCBSPLIT(0), SCBSPLIT(1))
                        If IsNothing(SCBLocation) = False Then

                            Dim SCBLN0 As Object = SCBLocation

                            ' A control block that is not in an LN0 is skipped; the remaining
                            ' services are still processed.
                            If SCBLN0.GetType IsNot objLN0 Then
                                Continue For
                            End If

                            ' The counter restarts at 0 for every service, so each control block's
                            ' LN0 is matched from the start of MUDefinitions, and again from the
                            ' start of Definitions.
                            Dim MUFoundIndex As Integer = 0

                            If IsNothing(SCBLN0.Inputs) = False Then
                                If IsNothing(SCBLN0.Inputs.Private) = False Then
                                    For Each SCL_Private As tPrivate In SCBLN0.Inputs.Private
                                        ' Only Privates whose text parses as a merging-unit
                                        ' definition are replaced; all other Privates are left as
                                        ' they are.
                                        If IsMUDefinition(SCL_Private.Text) Then
                                            SCL_Private.Type = MCL.SampleValueSubscribing.MUDefinitions(MUFoundIndex).Type
                                            ' Text becomes MAC, application ID, configuration
                                            ' revision and SMV identifier joined by colons. The
                                            ' application ID is written in hex, padded to four
                                            ' digits, so 16385 is written as 4001.
                                            SCL_Private.Text = String.Format("{0}:{1}:{2}:{3}", MCL.SampleValueSubscribing.MUDefinitions(MUFoundIndex).MacAddress, Hex(MCL.SampleValueSubscribing.MUDefinitions(MUFoundIndex).ApplicationId).PadLeft(4, "0"), MCL.SampleValueSubscribing.MUDefinitions(MUFoundIndex).ConfigurationRevision.ToString, MCL.SampleValueSubscribing.MUDefinitions(MUFoundIndex).SMVIdentifier)
                                            ' The index advances only on MU definitions.
                                            ' MUDefinitions is therefore matched in the order of
                                            ' the MU definition Privates.
                                            MUFoundIndex += 1
                                        End If
                                    Next
                                End If
                                ' SMV ExtRefs are matched by position to
                                ' SampleValueSubscribing.Definitions, with the counter reset
                                ' first. Definitions is expected to hold at least one entry per
                                ' SMV ExtRef in this LN0.
                                If IsNothing(SCBLN0.Inputs.ExtRef) = False Then
                                    MUFoundIndex = 0
                                    For Each SCL_ExtRef As tExtRef In SCBLN0.Inputs.ExtRef
                                        If SCL_ExtRef.ServiceType.Equals(tServiceType.SMV) Then

                                            ' intAddr packs twelve definition fields, from Name
                                            ' through Configured, separated by colons in the order
                                            ' listed.
                                            SCL_ExtRef.intAddr = String.Format("{0}:{1}:{2}:{3}:{4}:{5}:{6}:{7}:{8}:{9}:{10}:{11}", MCL.SampleValueSubscribing.Definitions(MUFoundIndex).Name, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).ChannelIndex,
                                                                                     MCL.SampleValueSubscribing.Definitions(MUFoundIndex).ElementGroup, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).MuNumber.ToString, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).Index.ToString, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).ExtCompNum.ToString,
                                                                                     MCL.SampleValueSubscribing.Definitions(MUFoundIndex).Operation.ToString, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).Extended_MU.ToString, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).Extended_Index.ToString,
                                                                                     MCL.SampleValueSubscribing.Definitions(MUFoundIndex).TransformerRadioIndex, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).CheckSynchronization, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).Configured)

                                            With SCL_ExtRef

                                                ' Empty definition strings are written as Nothing
                                                ' instead of empty text.
                                                .iedName = IIf([String].IsNullOrEmpty(MCL.SampleValueSubscribing.Definitions(MUFoundIndex).IedName), Nothing, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).IedName)
                                                .ldInst = IIf([String].IsNullOrEmpty(MCL.SampleValueSubscribing.Definitions(MUFoundIndex).LdInst), Nothing, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).LdInst)
                                                .lnClass = IIf([String].IsNullOrEmpty(MCL.SampleValueSubscribing.Definitions(MUFoundIndex).LnClass), Nothing, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).LnClass)
                                                .lnInst = IIf([String].IsNullOrEmpty(MCL.SampleValueSubscribing.Definitions(MUFoundIndex).LnInst), Nothing, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).LnInst)
                                                .doName = IIf([String].IsNullOrEmpty(MCL.SampleValueSubscribing.Definitions(MUFoundIndex).DoName), Nothing, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).DoName)
                                                .daName = IIf([String].IsNullOrEmpty(MCL.SampleValueSubscribing.Definitions(MUFoundIndex).DaName), Nothing, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).DaName)
                                                .srcCBName = IIf([String].IsNullOrEmpty(MCL.SampleValueSubscribing.Definitions(MUFoundIndex).SrcCBName), Nothing, MCL.SampleValueSubscribing.Definitions(MUFoundIndex).SrcCBName)

                                                Dim IsEmptysMUDef As Boolean = MCL.SampleValueSubscribing.Definitions(MUFoundIndex).MuNumber = 0 And MCL.SampleValueSubscribing.Definitions(MUFoundIndex).Index = 0 And MCL.SampleValueSubscribing.Definitions(MUFoundIndex).Operation = 0

                                            End With

                                            ' The counter advances only on SMV ExtRefs, so GOOSE
                                            ' ExtRefs in the same LN0 do not use up definitions.
                                            MUFoundIndex += 1

                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next

                End If


                'now output the report.
                If m_Report.Count > 0 Then

                    ' The report starts with the two resource messages on one line, followed by
                    ' each m_Report entry on its own line.
                    Dim ReportString As New StringBuilder(String.Format("{0} {1}", UNABLE_TO_PERFORM_EXTERNAL_BINDING_MAPPING, INREF_MISSING_FOR_THE_FOLLOWING_IND & Environment.NewLine))

                    For Each item As String In m_Report
                        ReportString.AppendLine(item)
                    Next
                    ' GetTempFileName creates an empty file to reserve a unique name. That file is
                    ' deleted here and created again by the StreamWriter below.
                    Dim ReportFile As String = System.IO.Path.GetTempFileName
                    System.IO.File.Delete(ReportFile)

                    Dim objFile As New System.IO.StreamWriter(ReportFile, False)
                    objFile.Write(ReportString.ToString)
                    objFile.Flush()
                    objFile.Close()

                    ' The user is asked first, and Notepad is started with the report path only on
                    ' Yes. The file stays in the temp folder either way.
                    If gMsgBox.MessageBox.Show(String.Format("{0} {1}{2}{3}", UNABLE_TO_PERFORM_EXTERNAL_BINDING_MAPPING, INREF_IS_MISSING_FOR_SOME_IND, Environment.NewLine, DO_YOU_WANT_TO_SEE_THE_REPORT), WARNING, gMsgBox.Buttons.YesNo, gMsgBox.InfoIcon.Attention, gMsgBox.ButtonsLayout.Layout1) = gMsgBox.MessageBoxResult.Yes Then
                        Shell("Notepad.exe " & ReportFile, AppWinStyle.NormalFocus)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True for text that splits on colons into exactly four parts, where cRegExpressions
    ''' accepts the first as a MAC address and the second and third as whole numbers. The fourth
    ''' part is not checked, and any other part count returns False.
    ''' </summary>
    Private Function IsMUDefinition(ByVal Value As String) As Boolean
        Dim SPLIT() As String = Value.Split(":")
        Dim Result As Boolean = False
        If SPLIT.Length = 4 Then
            If SCLLib.cRegExpressions.IsMacAddress(SPLIT(0)) AndAlso SCLLib.cRegExpressions.IsWholeNumber(SPLIT(1)) AndAlso SCLLib.cRegExpressions.IsWholeNumber(SPLIT(2)) Then
                Result = True
            End If
        End If
        Return Result
    End Function
End Class
End Namespace

' Rebuilds the SCL datasets from the MCL dataset definitions, checks dataset references against an
' IED server, resets signal values by regular expression and pairs mapped external-binding signals
' with their positions in a comma-separated list. The SCL side is handled late-bound: the schema
' types tDataSet and tFCDA are looked up by name in the namespace of the SCLType argument.
' PatchDatasets first empties every dataset and then appends new ones, resolving each FCDA path
' through m_SCLLibrary. CoupleMappedSignalsWithExtBndNameOrder writes the shared ExtBndName field
' before each search, and IsExtBndName reads it as the search target.
Imports MCLLib
Imports MCLLib.cIED_Type
Imports SCLLib.cSCL.cCBValues
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports System.IO
Imports SCLLib

Namespace SCL_Processor3_1
    Partial Public Class cSCLExport3_1
        Inherits cSclMCL

#Region "Good Old Fashioned Procs"

        Protected Delegate Function DFormatValue(ByVal MappedSignal As cSignal) As String


#Region "Patching Datasets"
        ''' <summary>
        ''' Works only when an IED server is found, using the section name that FindIEDServer
        ''' returns by reference. When datasets are configurable, all of them are cleared before the
        ''' definitions are rebuilt.
        ''' </summary>
        Protected Overrides Sub PatchDatasets(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)
            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_DATASETS)
            m_LastProcessedSection = "Datasets"

            Dim iedSection As String = String.Empty
            Dim iedServer As Object = FindIEDServer(Of SCLType)(SCL, iedSection)

            If iedServer IsNot Nothing Then
                'remove all datasets
                If MCL.Dataset.Are_configurable Then
                    For Each ld As Object In iedServer.LDevice
                        If ld.LN0.Dataset IsNot Nothing Then
                            ' Every existing dataset is cleared to zero length before rebuilding. If
                            ' datasets are not configurable, the existing ones are kept.
                            Array.Resize(ld.LN0.Dataset, 0)
                        End If
                        For Each ln As Object In ld.LN
                            If ln.Dataset IsNot Nothing Then
                                Array.Resize(ln.Dataset, 0)
                            End If
                        Next
                    Next
                End If
                ' Datasets are rebuilt only when they are configurable and at least one definition
                ' exists.
                If MCL.Dataset.Are_configurable AndAlso MCL.Dataset.Definitions.Length > 0 Then
                    'now create datasets
                    Dim cpr As New Cloner
                    For Each ds In MCL.Dataset.Definitions
                        ' A definition whose LD or LN instance cannot be found is skipped without
                        ' notice.
                        Dim refLn As Object = FindLogicalNode(iedServer, ds.LD_inst, ds.LN_inst)
                        If refLn IsNot Nothing Then
                            'add DataSet section
                            Dim dsType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tDataSet", True)
                            'Make tFCDA part
                            Dim fcdaType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tFCDA", True)

                            Dim desDS As Object = Activator.CreateInstance(dsType)
                            With desDS
                                Dim i As Integer = 0
                                .Name = ds.Name
                                If ds.FCDA_Elements.Length > 0 Then
                                    ' The array is sized to the number of elements, so slots that
                                    ' are never filled stay Nothing.
                                    .FCDA = Array.CreateInstance(fcdaType, ds.FCDA_Elements.Length)
                                    'Make FCDA part
                                    For Each element As String In ds.FCDA_Elements
                                        ' Splits on both '/' and '.', e.g.
                                        ' "LD0/XCBR1.ST.Pos.stVal" gives LD0, XCBR1, ST, Pos,
                                        ' stVal, that is LD, LN, FC and then the DO/DA parts.
                                        Dim splitter As String() = element.Split(New Char() {"/", "."})
                                        If splitter.Length >= 3 Then
                                            Dim path As cPath = m_SCLLibrary.Get_LogicalNode_signal_path(m_ExistingIEDName, iedSection, splitter(0), splitter(1))
                                            ' Continue For skips the i += 1 at the end of the
                                            ' loop, so the next element reuses this slot.
                                            If path Is Nothing Then Continue For
                                            .FCDA(i) = Activator.CreateInstance(fcdaType)
                                            With .FCDA(i)
                                                .ldInst = path.LD.Inst
                                                .prefix = path.LN.Prefix
                                                .lnClass = path.LN.lnClass
                                                .lnInst = path.LN.Inst
                                                ' The FC text is stored twice: as the schema
                                                ' enumeration on the FCDA and as plain text on the
                                                ' path.
                                                .fc = GetFCEnumeratedValue(splitter(2))
                                                path.FC = splitter(2)
                                                If splitter.Length >= 4 Then
                                                    For j As Integer = 3 To splitter.Length - 1
                                                        ' Joins the remaining parts with dots, so Pos and
                                                        ' stVal become "Pos.stVal". IIf avoids a leading dot
                                                        ' when DOName starts empty.
                                                        path.DOName = path.DOName & IIf(String.IsNullOrEmpty(path.DOName), "", ".") & splitter(j)
                                                    Next
                                                    ' Takes the joined name together with the FCDA's
                                                    ' doName and daName and splits it into those two
                                                    ' members.
                                                    m_SCLLibrary.GetDODANameSplit(m_ExistingIEDName, path, .doName, .daName)
                                                End If
                                            End With
                                        End If
                                        ' Elements with fewer than three parts still advance i,
                                        ' which leaves a Nothing slot.
                                        i += 1
                                    Next
                                End If
                            End With


                            ' A dataset is attached only if it has at least one non-Nothing FCDA.
                            ' Definitions without FCDA elements are never added.
                            If desDS.FCDA Is Nothing = False Then
                                'Apply condition to check if FCDA is empty if so don't add Dataset.
                                Dim cntas = Array.Exists(Of tFCDA)(desDS.FCDA, Function(x) x IsNot Nothing)
                                If cntas = True Then
                                    'add desDS to refLn.DataSet
                                    If refLn.DataSet Is Nothing Then
                                        ' The target LN's DataSet array grows by one for each
                                        ' appended dataset.
                                        refLn.DataSet = Array.CreateInstance(dsType, 1)
                                    Else
                                        Array.Resize(refLn.DataSet, refLn.DataSet.Length + 1)
                                    End If

                                    refLn.DataSet(refLn.DataSet.Length - 1) = cpr.Create_copy(desDS)

                                End If
                            End If

                        End If
                    Next
                End If
            End If
        End Sub

#End Region


#Region "Test IED Replay"

        ''' <summary>
        ''' Builds the full reference of every dataset on the server and compares it exactly
        ''' (case-sensitive) with DatasetRef. Returns False if there is no match.
        ''' </summary>
        Function IsValidDatasetReference(ByVal IEDName As String, ByRef Server As Object, ByVal DatasetRef As String) As Boolean
            Dim ld_Inst As String = String.Empty
            For Each ld In Server.LDevice
                If ld.LN0.Dataset IsNot Nothing Then
                    For Each ds In ld.LN0.Dataset
                        ' LN0 references use only the LN class, e.g. IED "IED1", LD "LD0", LLN0,
                        ' dataset "DS1" gives "IED1LD0/LLN0$DS1".
                        Dim ds_Name As String = String.Format("{0}{1}/{2}${3}", IEDName, ld.Inst, ld.LN0.LnClass, ds.Name)
                        If ds_Name.Equals(DatasetRef) Then Return True
                    Next
                End If
                For Each ln In ld.LN
                    If ln.Dataset IsNot Nothing Then
                        For Each ds In ln.Dataset
                            ' Other LNs use prefix + class + instance, so the prefix "Q0" with
                            ' XCBR and instance 1 gives "IED1LD0/Q0XCBR1$DS1".
                            Dim ds_Name As String = String.Format("{0}{1}/{2}{3}{4}${5}", IEDName, ld.Inst, ln.Prefix, ln.LnClass, ln.Inst, ds.Name)
                            If ds_Name.Equals(DatasetRef) Then Return True
                        Next
                    End If
                Next
            Next
            Return False
        End Function

#End Region

        'New Signal Reset for SCL files
        Protected Overridable Sub Reset(Of SCLType)(ByRef Value() As String, ByVal LowIdxCount As UInt16, ByVal HighIdxCount As Int16,
                                                ByVal RegExp As String, ByVal DefVal As String,
                                                Optional ByRef MappedDOList As SortedList(Of String, Object) = Nothing,
                                                Optional ByVal ExtBndNameValue As String() = Nothing)

            ' Replaces RegExp matches with DefVal in Value(LowIdxCount) through
            ' Value(HighIdxCount), inclusive. A negative upper index means there is nothing to
            ' reset.
            If HighIdxCount < 0 Then Exit Sub

            ' With a non-empty mapped DO list and binding names, each index is also checked
            ' against the list, and the plain loop below is skipped.
            If MappedDOList IsNot Nothing AndAlso MappedDOList.Count > 0 Then
                If ExtBndNameValue IsNot Nothing Then
                    For i As UInt16 = LowIdxCount To CUInt(HighIdxCount)
                        Value(i) = Regex.Replace(Value(i), RegExp, DefVal)

                        Dim ExtBndName As String = ExtBndNameValue(i)
                        Dim ExtBindNameSplit As String() = New String(2) {}
                        ExtBindNameSplit = ExtBndName.Split(".")
                        Dim ExtBindNameSplit_1_Str As String = ExtBindNameSplit(0)
                        ' Turns each run of letters in the first dot part into "InRef", e.g.
                        ' "Ind3" becomes "InRef3". That key selects the entry whose references are
                        ' patched.
                        Dim ExtBindNameSplit_1_InRef_Str As String = Regex.Replace(ExtBindNameSplit_1_Str, "[A-Za-z]+", "InRef")

                        If MappedDOList.ContainsKey(ExtBindNameSplit_1_InRef_Str.Trim) Then

                            Dim kvp_Value = MappedDOList(ExtBindNameSplit_1_InRef_Str.Trim)
                            Me.PatchReferences(Of SCLType)(kvp_Value, Nothing)
                            ' Units are patched only if the unchanged name, e.g. "Ind3", is also a
                            ' key.
                            If MappedDOList.TryGetValue(ExtBindNameSplit_1_Str.Trim, kvp_Value) Then
                                Me.PatchUnits(Of SCLType)(kvp_Value, Nothing)
                            End If
                        Else
                            ' Unmatched names are reported using parts of ExtBndNameValue(0), so
                            ' that entry needs at least three dot parts when i is 0 and at least
                            ' two otherwise.
                            Dim ExtBndSplit As String() = ExtBndNameValue(0).Split(".")
                            If i = 0 Then
                                m_Report.Add($"{ExtBndSplit(0)}\{ExtBndSplit(1)}\{ExtBndSplit(2)}")
                            Else
                                m_Report.Add($"{ExtBndSplit(0)}\{ExtBndSplit(1)}\{ExtBindNameSplit(0).Trim}")
                            End If
                        End If

                    Next


                    Exit Sub
                End If
            End If

            ' Fallback when there is no mapping data: only the regular-expression reset.
            For i As UInt16 = LowIdxCount To CUInt(HighIdxCount)
                Value(i) = Regex.Replace(Value(i), RegExp, DefVal)
            Next
        End Sub

        ''' <summary>
        ''' Used as the Array.FindIndex predicate. Because the predicate takes only the element, the
        ''' search target comes from the ExtBndName field, which must be set before each search.
        ''' </summary>
        Protected Overridable Function IsExtBndName(ByVal str As String) As Boolean
            If str.Trim = ExtBndName Then Return True
            Return False
        End Function

        Protected Overridable Sub CoupleMappedSignalsWithExtBndNameOrder(ByVal MappedLN As Object,
                                                                ByVal ExtBndNameType As String,
                                                                ByVal MappedExtBndList As List(Of cSignal),
                                                                ByRef ExtBndNameValue As String(),
                                                                ByRef HighInputIndex As Int16,
                                                                ByRef MappedExtBndSortedList As SortedList(Of UInt16, cSignal)
                                                                )

            ' Uses the first Private entry of the given type that has text. Its comma list gives
            ' the binding names, and HighInputIndex becomes their count minus one, so "Ind1,
            ' Ind2,Ind3" gives three names and HighInputIndex 2.
            If MappedLN IsNot Nothing Then
                For Each privateItem In MappedLN.Private
                    If privateItem.Type = ExtBndNameType Then
                        If privateItem.Text IsNot Nothing Then

                            Dim Splitter As String() = {","}

                            Dim IndexOfExtBndName As Int16 = -1
                            Dim ExtBndTxt As String = privateItem.Text.Trim

                            ExtBndNameValue = ExtBndTxt.Split(Splitter, StringSplitOptions.RemoveEmptyEntries)
                            HighInputIndex = ExtBndNameValue.Length - 1

                            If HighInputIndex > -1 AndAlso MappedExtBndList.Count > 0 Then

                                ' Refilled on every call. Each signal is keyed by the position of
                                ' its DestPath_DA in the list. Matching trims the list entries, so
                                ' " Ind2" matches "Ind2" at index 1.
                                MappedExtBndSortedList.Clear()
                                For Each ExtBndSignal In MappedExtBndList
                                    ExtBndName = ExtBndSignal.DestPath_DA

                                    IndexOfExtBndName = Array.FindIndex(ExtBndNameValue, AddressOf IsExtBndName)
                                    If IndexOfExtBndName <> -1 Then
                                        ' SortedList.Add throws if two signals resolve to the same
                                        ' position.
                                        MappedExtBndSortedList.Add(CUInt(IndexOfExtBndName), ExtBndSignal)
                                    End If
                                Next
                                Exit Sub
                            End If
                            ' Even when nothing could be matched, the search stops after the first
                            ' entry with text, while ExtBndNameValue and HighInputIndex keep its
                            ' values.
                            Exit For

                        End If
                    End If
                Next
            End If

        End Sub
#End Region


#Region "Raising Event to Form"
        ''' <summary>
        ''' Passes status messages unchanged to the base class.
        ''' </summary>
        Protected Overrides Sub RaiseStatusMessageEvent(ByVal Msg As String)
            MyBase.RaiseStatusMessageEvent(Msg)
        End Sub

#End Region

    End Class


End Namespace

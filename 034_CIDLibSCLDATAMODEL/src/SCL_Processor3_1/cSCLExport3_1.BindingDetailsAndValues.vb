' Fills the comma-separated private text fields of an external-binding logical node with values
' taken from mapped signals. PatchOtherExtBndDetails finds the node, orders the mapped signals by
' their position in the binding-name list, and passes each known private field to
' WriteValueOfAllBndSignals with a regex pattern, a reset value and a formatting delegate. That
' method writes each signal's formatted value into its slot and resets the unmapped slots. For the
' first private type only, the longer overload also copies each signal's data set, GoID,
' multiplier and SI unit into the node's data objects. It does this through PatchReferences,
' PatchUnits and PatchValue, which edit the SCL object tree through late binding.
Option Explicit On

Imports System.Text.RegularExpressions
Imports MCLLib
Namespace SCL_Processor3_1

    Partial Public Class cSCLExport3_1
        Inherits cSclMCL

        ''' <summary>
        ''' Returns without changes when the node name or bindable type is empty, when the node is
        ''' not found, or when the node has no private elements.
        ''' CoupleMappedSignalsWithExtBndNameOrder must fill ExtBndNameValue, the upper bound and
        ''' the sorted signal list through its arguments before any private text is rewritten.
        ''' </summary>
        Protected Overridable Sub PatchOtherExtBndDetails(Of SCLType)(ByVal StatusMsg As String, ByVal MappedExtBndList As List(Of cSignal),
                                                                      ByVal MappedLNName As String, ByVal BindableType As String, ByRef SCL As Object)
            ' The status message is raised before any check, so it is reported even when nothing
            ' ends up patched.
            RaiseStatusMessageEvent(StatusMsg)
            If String.IsNullOrEmpty(MappedLNName) Then
                Return
            End If
            Dim pIEDServer As Object = FindIEDServer(Of SCLType)(SCL)
            Dim lnEXTREF As Object = FindLogicalNode(pIEDServer, String.Empty, MappedLNName)
            If lnEXTREF Is Nothing OrElse lnEXTREF.Private Is Nothing OrElse String.IsNullOrEmpty(BindableType) Then
                Return
            End If
            Dim pvtNode As Object
            Dim extbndValue As String
            Dim MapSortedExtBndList As New SortedList(Of UShort, cSignal)
            Dim BndNameArrIdxUppBnd As Short = -1
            Dim ExtBndNameValue(-1) As String
            Dim sExtBndCore(14) As String
            ' Entries 0 to 13 name the private element types handled below, and each pairs with
            ' the same index in ExtBndMatchPatterns and ExtBndResetValues. Entry 14 is used only
            ' to order the binding names.
            sExtBndCore = cConstants.GetExtBndPvtTypes(BindableType)
            Call CoupleMappedSignalsWithExtBndNameOrder(lnEXTREF, sExtBndCore(14), MappedExtBndList, ExtBndNameValue, BndNameArrIdxUppBnd, MapSortedExtBndList)
            ' An upper bound still at -1 means no binding-name slots were found, so every private
            ' element is left untouched.
            If Not BndNameArrIdxUppBnd = -1 Then
                ' Private elements whose type matches none of the 14 entries are skipped. A
                ' matched element's text goes through extbndValue because the writer takes it
                ' ByRef.
                For Each pvtNode In lnEXTREF.Private
                    Select Case pvtNode.Type
                        Case sExtBndCore(0)
                            extbndValue = pvtNode.Text
                            ' Only this first type uses the overload that also patches the node's
                            ' reference and unit data objects; all other types only rewrite their
                            ' text.
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(0), cConstants.ExtBndResetValues(0), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatMACAddr, lnEXTREF, ExtBndNameValue)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(1)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(1), cConstants.ExtBndResetValues(1), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatAppID)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(2)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(2), cConstants.ExtBndResetValues(2), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatConfRev)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(3)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(3), cConstants.ExtBndResetValues(3), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatDataObjIdx)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(4)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(4), cConstants.ExtBndResetValues(4), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatElmIdx)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(5)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(5), cConstants.ExtBndResetValues(5), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatDefVal)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(6)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(6), cConstants.ExtBndResetValues(6), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatDataType)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(7)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(7), cConstants.ExtBndResetValues(7), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatQualObjFlag)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(8)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(8), cConstants.ExtBndResetValues(8), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatQualObjIdx)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(9)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(9), cConstants.ExtBndResetValues(9), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatQualElmIdx)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(10)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(10), cConstants.ExtBndResetValues(10), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatExpr)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(11)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(11), cConstants.ExtBndResetValues(11), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatTargetVal)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(12)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(12), cConstants.ExtBndResetValues(12), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatQualMask)
                            pvtNode.Text = extbndValue
                        Case sExtBndCore(13)
                            extbndValue = pvtNode.Text
                            Call WriteValueOfAllBndSignals(Of SCLType)(extbndValue, cConstants.ExtBndMatchPatterns(13), cConstants.ExtBndResetValues(13), MapSortedExtBndList, BndNameArrIdxUppBnd, AddressOf FormatConfStatus)
                            pvtNode.Text = extbndValue
                    End Select
                Next
            End If
        End Sub

        ''' <summary>
        ''' Splits the private text at commas into one slot per binding name and walks the mapped
        ''' signals in ascending slot order. Each gap before a written slot is reset, and so is the
        ''' tail up to BndNameUppBnd. Example: with upper bound 3 and signals at 1 and 3, it resets
        ''' slot 0, writes 1, resets 2 and writes 3, then skips the tail because the next index is
        ''' 4. The text must hold a slot for every key and up to the bound, or indexing fails.
        ''' </summary>
        Protected Overridable Sub WriteValueOfAllBndSignals(Of SCLType)(ByRef PvtText As String, ByVal MatchPattern As String, ByVal ResetValue As String,
                                                                        ByVal MappedExtBndSortedList As SortedList(Of UShort, cSignal), ByVal BndNameUppBnd As Short,
                                                                        ByRef FncFmtValue As DFormatValue)
            Dim pvtTextSColList() As String = PvtText.Split(","c)
            Dim SortedList As IDictionaryEnumerator = CType(MappedExtBndSortedList.GetEnumerator(), IDictionaryEnumerator)
            Dim BndNameArrIdx As UShort = 0
            Dim BndNameArrIdxNum As Short = 0
            Dim FistBndSignal As cSignal = Nothing
            While SortedList.MoveNext
                ' Keys are converted from UShort to Short here, so a key above 32767 overflows.
                BndNameArrIdxNum = CType(SortedList.Key, Short)
                FistBndSignal = CType(SortedList.Value, cSignal)
                ' Resets the gap since the previous write; when the key directly follows the last
                ' written slot, the end passed is one below the start.
                Call Reset(Of SCLType)(pvtTextSColList, BndNameArrIdx, CType(BndNameArrIdxNum - 1s, Short), MatchPattern, ResetValue, Nothing, Nothing)
                ' Only the part of the slot that matches MatchPattern is replaced, and any text
                ' outside the match is kept.
                pvtTextSColList(BndNameArrIdxNum) = Regex.Replace(pvtTextSColList(BndNameArrIdxNum), MatchPattern, FncFmtValue(FistBndSignal))
                BndNameArrIdx = CType(BndNameArrIdxNum + 1s, UShort)
            End While
            If BndNameArrIdx <= BndNameUppBnd Then
                Call Reset(Of SCLType)(pvtTextSColList, BndNameArrIdx, BndNameUppBnd, MatchPattern, ResetValue, Nothing, Nothing)
            End If
            ' Rejoining with commas keeps the slot count and order of the original text.
            PvtText = String.Join(",", pvtTextSColList)
        End Sub

        ''' <summary>
        ''' Uses the same slot walk as the shorter overload, and also loads the node's mapped data
        ''' objects and passes them, with ExtBndNameValue, to every Reset call. For each written
        ''' signal it also patches the node's reference and unit data objects.
        ''' </summary>
        Protected Overridable Sub WriteValueOfAllBndSignals(Of SCLType)(ByRef PvtText As String, ByVal MatchPattern As String, ByVal ResetValue As String,
                                                                        ByVal MappedExtBndSortedList As SortedList(Of UShort, cSignal), ByVal BndNameUppBnd As Short,
                                                                        ByRef FncFmtValue As DFormatValue, ByVal MappedLN As Object,
                                                                        ByVal ExtBndNameValue() As String)
            Dim pvtTextSColList() As String = PvtText.Split(","c)
            Dim SortedList As IDictionaryEnumerator = CType(MappedExtBndSortedList.GetEnumerator(), IDictionaryEnumerator)
            Dim BndNameArrIdx As UShort = 0
            Dim BndNameArrIdxNum As Short = 0
            Dim FistBndSignal As cSignal = Nothing
            ' Loaded once before the loop and shared by all Reset calls and lookups below.
            Dim SortedDataObjs As SortedList(Of String, Object) = FindMappedDOs(MappedLN)
            While SortedList.MoveNext
                BndNameArrIdxNum = CType(SortedList.Key, Short)
                FistBndSignal = CType(SortedList.Value, cSignal)
                Call Reset(Of SCLType)(pvtTextSColList, BndNameArrIdx, CType(BndNameArrIdxNum - 1s, Short), MatchPattern, ResetValue, SortedDataObjs, ExtBndNameValue)
                pvtTextSColList(BndNameArrIdxNum) = Regex.Replace(pvtTextSColList(BndNameArrIdxNum), MatchPattern, FncFmtValue(FistBndSignal))
                Dim dotSplitArry(2) As String
                ' The first dot-separated part of the destination path is the data object name.
                ' Each run of letters in it is replaced by InRef to name the reference object, so
                ' Ind3.stVal gives Ind3 and then InRef3.
                dotSplitArry = FistBndSignal.DestPath_DA.Split("."c)
                Dim SrcRefDO As String = Regex.Replace(dotSplitArry(0), pattern:="[A-Za-z]+", replacement:="InRef")
                ' Item throws when the key is absent, so the derived InRef object must exist among
                ' the mapped data objects.
                Dim lnDO As Object = SortedDataObjs.Item(SrcRefDO)
                Call PatchReferences(Of SCLType)(lnDO, FistBndSignal)
                ' Units are patched on the original data object only when it is present; if it is
                ' missing, that step is skipped.
                If SortedDataObjs.TryGetValue(dotSplitArry(0), lnDO) Then
                    Call PatchUnits(Of SCLType)(lnDO, FistBndSignal)
                End If
                ' The next gap starts right after the slot just written.
                BndNameArrIdx = CType(BndNameArrIdxNum + 1s, UShort)
            End While
            If BndNameArrIdx <= BndNameUppBnd Then
                Call Reset(Of SCLType)(pvtTextSColList, BndNameArrIdx, BndNameUppBnd, MatchPattern, ResetValue, SortedDataObjs, ExtBndNameValue)
            End If
            PvtText = String.Join(",", pvtTextSColList)
        End Sub

        ''' <summary>
        ''' Writes the signal's DataSet into setSrcRef and its GoID into setSrcCB, or an empty
        ''' string into both when no signal is given. A Nothing data object is ignored, and DAIs
        ''' with other names keep their values.
        ''' </summary>
        Protected Overridable Sub PatchReferences(Of SCLType)(ByRef MappedDO As Object, Optional ByVal MappedSignal As cSignal = Nothing)
            Dim vDAI As Object
            If Not MappedDO Is Nothing Then
                For Each vDAI In MappedDO.DAI
                    Select Case vDAI.name
                        Case "setSrcRef"
                            Call PatchValue(Of SCLType)(vDAI, If(Not MappedSignal Is Nothing, MappedSignal.DataSet, String.Empty))
                        Case "setSrcCB"
                            Call PatchValue(Of SCLType)(vDAI, If(Not MappedSignal Is Nothing, MappedSignal.GoID, String.Empty))
                    End Select
                Next
            End If
        End Sub

        ''' <summary>
        ''' Finds the first SDI named units and writes the signal's Multiplier and SIUnit into its
        ''' multiplier and SIUnit DAIs. When no signal is given, it writes empty strings instead.
        ''' </summary>
        Protected Overridable Sub PatchUnits(Of SCLType)(ByRef MappedDO As Object, Optional ByVal MappedSignal As cSignal = Nothing)
            Dim vSDI As Object
            Dim vDAI As Object
            If Not MappedDO Is Nothing Then
                For Each vSDI In MappedDO.SDI
                    If vSDI.name = "units" Then
                        For Each vDAI In vSDI.DAI
                            Select Case vDAI.name
                                Case "multiplier"
                                    Call PatchValue(Of SCLType)(vDAI, If(Not MappedSignal Is Nothing, MappedSignal.Multiplier, String.Empty))
                                Case "SIUnit"
                                    Call PatchValue(Of SCLType)(vDAI, If(Not MappedSignal Is Nothing, MappedSignal.SIUnit, String.Empty))
                            End Select
                        Next
                        ' Stops after the first units SDI, so any later SDI with the same name is
                        ' not touched.
                        Return
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sets the value of a DAI whether it has no Val entries yet or several.
        ''' </summary>
        Protected Overridable Sub PatchValue(Of SCLType)(ByRef DAI As Object, ByVal DAIValue As String)
            If Not DAI Is Nothing Then
                ' SCLType is used only to find the tVal class in its own assembly and namespace,
                ' so the same code serves any generated schema class set. Passing True makes a
                ' missing type throw instead of returning Nothing.
                Dim SCLtVal As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tVal", True)
                If DAI.Val Is Nothing Then
                    ' With no Val yet, a one-element tVal array is created and its single entry is
                    ' filled.
                    DAI.Val = Array.CreateInstance(SCLtVal, 1)
                    DAI.Val(0) = Activator.CreateInstance(SCLtVal)
                    DAI.Val(0).Value = DAIValue
                Else
                    Dim vVal As Object
                    ' Every existing entry receives the same value, and no entries are added or
                    ' removed.
                    For Each vVal In DAI.Val
                        vVal.Value = DAIValue
                    Next
                End If
            End If
        End Sub

    End Class

End Namespace

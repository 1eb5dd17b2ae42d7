' Renames an IED in an SCL object tree and carries the rename into strings below it that start
' with the old name. RenameIED sets the new name, then walks the logical devices and associations
' under each access point's server. The logical-device pass visits LN0 and every LN. Each leaf
' string goes through FindAndReplace, which replaces a leading old name in place.
Imports CIDLib.SCL_DATA_MODEL.SCL_Processor3_1

Namespace SCL_Processor3_1

    Public Class cIEDHelper

        ''' <summary>
        ''' String.Equals here is ordinal and case-sensitive, and it accepts Nothing. Renaming ied1
        ''' to IED1 still runs the full pass, while an identical name returns before anything
        ''' changes. The old name is captured first because IED.Name is overwritten before the walk.
        ''' </summary>
        Public Shared Sub RenameIED(ByRef IED As tIED, NewName As String)

            Dim currentName = IED.Name

            If String.Equals(currentName, NewName) Then
                Exit Sub
            End If

            IED.Name = NewName

            If IED.AccessPoint IsNot Nothing Then
                For Each ap In IED.AccessPoint
                    Dim server = ap.Server
                    If server IsNot Nothing Then
                        RenameIEDInLogicalDevices(server.LDevice, currentName, NewName)
                        RenameIEDInAssociations(server.Association, currentName, NewName)

                    End If
                Next
            End If

        End Sub

        Private Shared Sub RenameIEDInLogicalDevices(
                ByRef LogicalDevices As tLDevice(),
                OldName As String, NewName As String)

            If LogicalDevices Is Nothing Then
                Exit Sub
            End If

            For Each logicalDevice In LogicalDevices

                With logicalDevice

                    ' Passing a property such as .Inst ByRef makes VB copy it into a temporary and
                    ' assign it back through the setter after the call. That write-back is how the
                    ' change reaches the object. Example: with IED1 renamed to P, Inst IED1LD0
                    ' becomes PLD0.
                    FindAndReplace(.Inst, OldName, NewName)

                    ' GSE and sampled value control blocks are read only from LN0. Datasets,
                    ' report and log control blocks come from LN0 and then from every LN.
                    RenameIEDInGSEControls(.LN0.GSEControl, OldName, NewName)
                    RenameIEDInSAVControls(.LN0.SampledValueControl, OldName, NewName)

                    RenameIEDInDatasets(.LN0.DataSet, OldName, NewName)
                    RenameIEDInRCBs(.LN0.ReportControl, OldName, NewName)
                    RenameIEDInLCBs(.LN0.LogControl, OldName, NewName)

                    If (.LN IsNot Nothing) Then
                        For Each LN In .LN

                            RenameIEDInDatasets(LN.DataSet, OldName, NewName)
                            RenameIEDInRCBs(LN.ReportControl, OldName, NewName)
                            RenameIEDInLCBs(LN.LogControl, OldName, NewName)

                        Next

                    End If

                End With

            Next

        End Sub

        Private Shared Sub RenameIEDInAssociations(ByRef Assocs As tAssociation(), OldName As String, NewName As String)

            If Assocs Is Nothing Then Exit Sub

            For Each assoc In Assocs
                With assoc
                    FindAndReplace(.IedName, OldName, NewName)
                End With
            Next
        End Sub

        Private Shared Sub RenameIEDInGSEControls(ByRef GSEControls As tGSEControl(), OldName As String, NewName As String)
            If GSEControls Is Nothing Then Exit Sub

            For Each Gse In GSEControls
                With Gse
                    FindAndReplace(.AppID, OldName, NewName)
                End With
            Next
        End Sub

        Private Shared Sub RenameIEDInSAVControls(ByRef SAVs As tSampledValueControl(), OldName As String, NewName As String)
            If SAVs Is Nothing Then Exit Sub

            For Each item In SAVs
                With item
                    FindAndReplace(.SmvID, OldName, NewName)
                End With
            Next
        End Sub

        Private Shared Sub RenameIEDInDatasets(ByRef Datasets As tDataSet(), OldName As String, NewName As String)
            If Datasets Is Nothing Then Exit Sub

            For Each item In Datasets

                ' Only each FCDA's ldInst is touched. Datasets without FCDA entries are skipped.
                If item.FCDA IsNot Nothing Then
                    For Each fcda In item.FCDA
                        With fcda
                            FindAndReplace(.LdInst, OldName, NewName)
                        End With
                    Next
                End If

            Next
        End Sub

        Private Shared Sub RenameIEDInRCBs(ByRef RCBs As tReportControl(), OldName As String, NewName As String)
            If RCBs Is Nothing Then Exit Sub

            For Each RCB In RCBs
                With RCB
                    FindAndReplace(.RptID, OldName, NewName)
                End With
            Next
        End Sub

        Private Shared Sub RenameIEDInLCBs(ByRef LCBs As tLogControl(), OldName As String, NewName As String)
            If LCBs Is Nothing Then Exit Sub

            For Each LCB In LCBs
                With LCB
                    FindAndReplace(.LogName, OldName, NewName)
                End With
            Next
        End Sub

        ''' <summary>
        ''' StartsWith also matches longer names, and only that leading part is replaced. For
        ''' example, with IED1 renamed to P, IED10_IED1 becomes P0_IED1. A Nothing Item throws
        ''' inside the Try and is left unchanged.
        ''' </summary>
        Private Shared Sub FindAndReplace(ByRef Item As String, StartsWithStr As String, ReplacementStr As String)

            Try

                ' StartsWith with a single string argument compares using the current culture, not
                ' ordinally.
                If Item.StartsWith(StartsWithStr) Then

                    ' VB's & treats a Nothing ReplacementStr as empty, so in that case the matched
                    ' prefix is simply removed.
                    Item = ReplacementStr & Item.Substring(StartsWithStr.Length)

                End If

            Catch ex As Exception

            End Try

        End Sub


    End Class

End Namespace

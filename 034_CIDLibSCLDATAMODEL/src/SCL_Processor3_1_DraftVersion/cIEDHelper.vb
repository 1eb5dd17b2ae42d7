' Renames an IED in an SCL data model and carries the change into strings that begin with the
' IED's name. RenameIED walks each access point's server and passes its logical devices and
' associations to helpers. The logical-device helper goes on into LN0 and each LN to reach the
' GSE, sampled value, dataset, report and log control blocks. Every path ends in FindAndReplace,
' which swaps only a leading match of the old name, so strings that contain it elsewhere stay as
' they are.
Namespace SCL_Processor3_1_DraftVersion

Public Class cIEDHelper
    ''' <summary>
    ''' Does nothing when the names are equal under String.Equals, which is ordinal and
    ''' case-sensitive. IED.Name is set before any nested string is touched. An IED without access
    ''' points or servers only has its own name changed.
    ''' </summary>
    Public Shared Sub RenameIED(ByRef IED As tIED, NewName As String)
        ' Captured before the overwrite so the helpers can still match the old prefix.
        Dim OldName As String = IED.Name
        If Not String.Equals(OldName, NewName) Then
            IED.Name = NewName

            If Not IED.AccessPoint Is Nothing Then
                For Each AP As tAccessPoint In IED.AccessPoint

                    'Misc cond from AccessPoint.Server.LDevice 
                    If Not AP.Server Is Nothing Then
                        With AP.Server
                            RenameIEDInLogicalDevices(.LDevice, OldName, NewName)
                            RenameIEDInAssociations(.Association, OldName, NewName)
                        End With
                    End If


                Next
            End If


        End If
    End Sub

    ''' <summary>
    ''' LN0 is read with no null check, so each logical device passed here must carry one; otherwise
    ''' the NullReferenceException escapes after earlier devices are already renamed. GSE and
    ''' sampled value controls are taken from LN0 only, while datasets, reports and logs come from
    ''' LN0 and from every LN.
    ''' </summary>
    Private Shared Sub RenameIEDInLogicalDevices(ByRef LogicalDevices() As tLDevice, OldName As String, NewName As String)
        If Not LogicalDevices Is Nothing Then
            For Each LD As tLDevice In LogicalDevices
                'IED Name prefix is stored in LogicalDevice.inst attribute
                With LD
                    FindAndReplace(.Inst, OldName, NewName)

                    RenameIEDInGSEControls(.LN0.GSEControl, OldName, NewName)
                    RenameIEDInSAVControls(.LN0.SampledValueControl, OldName, NewName)
                    RenameIEDInDatasets(.LN0.DataSet, OldName, NewName)
                    RenameIEDInRCBs(.LN0.ReportControl, OldName, NewName)
                    RenameIEDInLCBs(.LN0.LogControl, OldName, NewName)

                    If Not .LN Is Nothing Then
                        For Each LN As tLN In .LN
                            RenameIEDInDatasets(LN.DataSet, OldName, NewName)
                            RenameIEDInRCBs(LN.ReportControl, OldName, NewName)
                            RenameIEDInLCBs(LN.LogControl, OldName, NewName)
                        Next
                    End If
                End With
            Next
        End If
    End Sub

    Private Shared Sub RenameIEDInAssociations(ByRef Assocs() As tAssociation, OldName As String, NewName As String)
        If Not Assocs Is Nothing Then
            For Each Assoc As tAssociation In Assocs
                With Assoc
                    FindAndReplace(.IedName, OldName, NewName)
                End With
            Next
        End If
    End Sub

    Private Shared Sub RenameIEDInGSEControls(ByRef GSEControls() As tGSEControl, OldName As String, NewName As String)
        If Not GSEControls Is Nothing Then
            For Each GSE As tGSEControl In GSEControls
                With GSE
                    FindAndReplace(.AppID, OldName, NewName)
                End With
            Next
        End If
    End Sub
    Private Shared Sub RenameIEDInSAVControls(ByRef SAVs() As tSampledValueControl, OldName As String, NewName As String)
        If Not SAVs Is Nothing Then
            For Each SVContrl As tSampledValueControl In SAVs
                With SVContrl
                    FindAndReplace(.SmvID, OldName, NewName)
                End With
            Next
        End If
    End Sub

    Private Shared Sub RenameIEDInDatasets(ByRef Datasets() As tDataSet, OldName As String, NewName As String)
        If Not Datasets Is Nothing Then
            For Each DS As tDataSet In Datasets
                'Within FCDA, ldInst stores the LD name
                If Not DS.FCDA Is Nothing Then
                    For Each FCDA As tFCDA In DS.FCDA
                        With FCDA
                            FindAndReplace(.LdInst, OldName, NewName)
                        End With
                    Next
                End If
            Next
        End If
    End Sub

    Private Shared Sub RenameIEDInRCBs(ByRef RCBs() As tReportControl, OldName As String, NewName As String)
        If Not RCBs Is Nothing Then
            For Each RCB As tReportControl In RCBs
                'Within Report control name is in ReportControl.rptID attribute
                With RCB
                    FindAndReplace(.RptID, OldName, NewName)
                End With
            Next
        End If
    End Sub
    Private Shared Sub RenameIEDInLCBs(ByRef LCBs() As tLogControl, OldName As String, NewName As String)
        If Not LCBs Is Nothing Then
            For Each LCB As tLogControl In LCBs
                With LCB
                    FindAndReplace(.LogName, OldName, NewName)
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Replaces a leading StartsWithStr in Item and writes the result back through ByRef. For
    ''' example, Item "IED1_LD0" with old "IED1" and new "BAY2" gives "BAY2_LD0". "IED10_LD0" also
    ''' starts with "IED1" and becomes "BAY20_LD0", while "X_IED1" is left alone.
    ''' </summary>
    Private Shared Sub FindAndReplace(ByRef Item As String, StartsWithStr As String, ReplacementStr As String)
        Try
            ' StartsWith without a comparison argument is case-sensitive and culture-sensitive. An
            ' empty old name matches every item, so the new name is prepended.
            If Item.StartsWith(StartsWithStr) Then
                Item = ReplacementStr & Item.Substring(StartsWithStr.Length)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class

End Namespace

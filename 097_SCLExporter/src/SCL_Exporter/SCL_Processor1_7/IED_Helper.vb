' Schema 1.7's IED_Helper: the renaming of SCL_Processor1_4.IED_Helper over the 1.7 classes.
Namespace SCL_Exporter.SCL_Processor1_7
Public Class IED_Helper

#Region "rename Device"
    ''' <summary>
    ''' will rename a device and also the Logical device.
    ''' </summary>
    ''' <param name="pDevice">the device to be modified.</param>
    ''' <param name="New_name">the name to be set.</param>
    Public Shared Sub Rename_device(ByRef pDevice As tIED, ByVal New_name As String)
        ' The old name is kept because every nested rename matches on it after pDevice.Name has
        ' already changed.
        Dim old_ied_name As String
        old_ied_name = pDevice.Name

        ' String.Equals is ordinal and case-sensitive, so a name that changes only in letter case
        ' still walks the whole tree.
        If String.Equals(old_ied_name, New_name) Then Exit Sub
        'Rename device
        pDevice.Name = New_name
        'rename logical devices instance
        If pDevice.AccessPoints IsNot Nothing Then
            For Each acp In pDevice.AccessPoints
                For Each srv In acp.Items
                    ' Only tServer items carry logical devices and associations. Other item types
                    ' are left unchanged.
                    If TypeOf (srv) Is tServer Then
                        With DirectCast(srv, tServer)
                            Rename_IED_in_Logical_Devices(.LogicalDevices, old_ied_name, New_name)
                            Rename_IED_in_associations(.Associations, old_ied_name, New_name)
                        End With
                    End If
                Next
            Next
        End If
    End Sub

    Private Shared Sub Rename_IED_in_Logical_Devices(ByRef pLogical_devices As tLDevice(), _
                                                     ByVal Old_name As String, _
                                                     ByVal New_name As String)
        If pLogical_devices Is Nothing Then Exit Sub
        For Each lDevice In pLogical_devices
            Check_and_replace(lDevice.Instance, Old_name, New_name)

            Rename_IED_in_GSE_Controls(lDevice.LN0.GSEControls, Old_name, New_name)
            Rename_IED_in_SAV_Controls(lDevice.LN0.SampledValueControls, Old_name, New_name)
            Rename_IED_in_Datasets(lDevice.LN0.DataSets, Old_name, New_name)
            Rename_IED_in_RCBs(lDevice.LN0.ReportControls, Old_name, New_name)
            Rename_IED_in_LCBs(lDevice.LN0.LogControls, Old_name, New_name)

            ' LN0 references are renamed above, before this check, so a logical device with no
            ' further logical nodes is still handled.
            If lDevice.LNs Is Nothing Then Continue For
            For Each lnode In lDevice.LNs
                Rename_IED_in_Datasets(lnode.DataSets, Old_name, New_name)
                Rename_IED_in_RCBs(lnode.ReportControls, Old_name, New_name)
                Rename_IED_in_LCBs(lnode.LogControls, Old_name, New_name)
            Next
        Next
    End Sub

    Private Shared Sub Rename_IED_in_associations(ByRef pAssoc As tAssociation(), _
                                                  ByVal Old_name As String, _
                                                  ByVal New_name As String)
        If pAssoc Is Nothing Then Exit Sub
        For Each Assoc In pAssoc
            ' IEDName holds a whole device name, so only that very name is renamed; "IED10" stays
            ' when "IED1" is renamed.
            If Assoc.IEDName = Old_name Then Assoc.IEDName = New_name
        Next
    End Sub

    Private Shared Sub Rename_IED_in_GSE_Controls(ByRef pGSE As tGSEControl(), ByVal Old_name As String, ByVal new_name As String)
        If pGSE Is Nothing Then Exit Sub
        For Each igse In pGSE
            Check_and_replace(igse.ApplicationIdentifier, Old_name, new_name)
        Next
    End Sub

    Private Shared Sub Rename_IED_in_SAV_Controls(ByRef pSAV As tSampledValueControl(), ByVal Old_name As String, ByVal new_name As String)
        If pSAV Is Nothing Then Exit Sub
        For Each sav In pSAV
            Check_and_replace(sav.SampledValueIdentifier, Old_name, new_name)
        Next
    End Sub

    Private Shared Sub Rename_IED_in_Datasets(ByRef pDataset As tDataSet(), ByVal Old_name As String, ByVal new_name As String)
        If pDataset Is Nothing Then Exit Sub
        For Each d_set In pDataset
            For Each fcda In d_set.FCDAs
                Check_and_replace(fcda.LogicalDeviceInstance, Old_name, new_name)
            Next
        Next
    End Sub

    Private Shared Sub Rename_IED_in_RCBs(ByRef pRCB As tReportControl(), ByVal Old_name As String, ByVal new_name As String)
        If pRCB Is Nothing Then Exit Sub
        For Each rcb In pRCB
            Check_and_replace(rcb.ReportIdentifier, Old_name, new_name)
        Next
    End Sub

    Private Shared Sub Rename_IED_in_LCBs(ByRef pLCB As tLogControl(), ByVal Old_name As String, ByVal new_name As String)
        If pLCB Is Nothing Then Exit Sub
        For Each lcb In pLCB
            ' Both the log name and the dataset name are checked, and each is replaced
            ' independently of the other.
            Check_and_replace(lcb.LogName, Old_name, new_name)
            Check_and_replace(lcb.DataSetName, Old_name, new_name)
        Next
    End Sub

    ''' <summary>
    ''' Item changes only when it starts with Starts_with_str, and only that prefix is swapped.
    ''' Renaming "IED1" to "X" turns "IED1_LD_IED1" into "X_LD_IED1". It also turns "IED10" into
    ''' "X0", because the prefix test does not stop at a name boundary.
    ''' An Item that is Nothing, such as an absent rptID, is left as it is.
    ''' </summary>
    Private Shared Sub Check_and_replace(ByRef Item As String, ByVal Starts_with_str As String, ByVal Replacement_str As String)
        If Item IsNot Nothing AndAlso Item.StartsWith(Starts_with_str) Then Item = Replacement_str & Item.Substring(Starts_with_str.Length)
    End Sub
#End Region

End Class
End Namespace

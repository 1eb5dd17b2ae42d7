Imports MCLLib

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "SCL tree look-ups"
    ''' <summary>
    ''' The exporter patches the first subnetwork only, and in it the first connected access point
    ''' (the one Patch_IED_Name renames).
    ''' </summary>
    Private Function Find_SubNetwork(ByRef SCL As Object) As Object
        If SCL.Communication Is Nothing OrElse SCL.Communication.SubNetworks Is Nothing Then Return Nothing
        Return SCL.Communication.SubNetworks(0)
    End Function

    Private Function Find_ConnectedAP(ByRef SCL As Object) As Object
        Dim subNet As Object = Find_SubNetwork(SCL)
        If subNet Is Nothing OrElse subNet.ConnectedAccessPoints Is Nothing Then Return Nothing
        Return subNet.ConnectedAccessPoints(0)
    End Function

    ''' <summary>
    ''' The first access point of the first IED; AccessPoint receives its name.
    ''' </summary>
    Private Function Find_IED_AccessPoint(Of SCL_Type)(ByRef SCL As Object, Optional ByRef AccessPoint As String = "") As Object
        If SCL.IEDs Is Nothing OrElse SCL.IEDs(0).AccessPoints Is Nothing Then Return Nothing
        AccessPoint = SCL.IEDs(0).AccessPoints(0).Name
        Return SCL.IEDs(0).AccessPoints(0)
    End Function

    ''' <summary>
    ''' The server of that access point (the first of its items that is a server).
    ''' </summary>
    Private Function Find_IED_server(Of SCL_Type)(ByRef SCL As Object, Optional ByRef AccessPoint As String = "") As Object
        Dim server_type As Type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tServer", True)
        Dim access_point As Object = Find_IED_AccessPoint(Of SCL_Type)(SCL, AccessPoint)
        If access_point Is Nothing OrElse access_point.Items Is Nothing Then Return Nothing
        For Each item In access_point.Items
            If item IsNot Nothing AndAlso item.GetType Is server_type Then Return item
        Next
        Return Nothing
    End Function
#End Region

#Region "Private elements and report control blocks"
    ''' <summary>
    ''' Writes the second interface's GOOSE settings and both publish flags into the GSE's private
    ''' entries, adding each missing entry and overwriting the first existing match.
    ''' </summary>
    Private Shared Sub UpdateGSEPrivateElements(Of TPrivate As New)(ByVal PrivateElements As List(Of TPrivate), ByVal Service As cService)
        Set_private_element(PrivateElements, "GOOSE Repeat Transmission Increment", Service.Increment.ToString)
        Set_private_element(PrivateElements, "MAC-2", Service.MACAddress2)
        Set_private_element(PrivateElements, "APPID-2", Hex(Service.AppID2).PadLeft(4, "0"c))
        Set_private_element(PrivateElements, "VLAN-2", Hex(Service.VLANIdentifier2).PadLeft(3, "0"c))
        Set_private_element(PrivateElements, "VLAN-PRIORITY-2", Service.VLANPriority2.ToString)
        Set_private_element(PrivateElements, "Interface1-Publish-Enable", Convert.ToInt16(Service.bPublishIx1).ToString)
        Set_private_element(PrivateElements, "Interface2-Publish-Enable", Convert.ToInt16(Service.bPublishIx2).ToString)
    End Sub

    Private Shared Sub Set_private_element(Of TPrivate As New)(ByVal PrivateElements As List(Of TPrivate), ByVal Type As String, ByVal Text As String)
        Dim element As Object = PrivateElements.FirstOrDefault(Function(x) CObj(x).Type.Equals(Type, StringComparison.InvariantCultureIgnoreCase))
        If element Is Nothing Then
            element = New TPrivate
            element.Type = Type
            PrivateElements.Add(element)
        End If
        element.Text = Text
    End Sub

    ''' <summary>
    ''' Copies the set trigger options into the report control; unset ones keep their value.
    ''' </summary>
    Private Sub PathReportControlTriggerOptions(Of SCL_Type)(ByVal Trigger_options As cReport_Trig_ops, ByVal ReportCtrl As Object)
        If ReportCtrl.TriggerOptions Is Nothing Then
            ReportCtrl.TriggerOptions = Activator.CreateInstance(GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tTrgOps", True))
        End If
        With ReportCtrl.TriggerOptions
            If Trigger_options.Data_change IsNot Nothing Then .DataChange = Trigger_options.Data_change
            If Trigger_options.Quality_change IsNot Nothing Then .QualityChange = Trigger_options.Quality_change
            If Trigger_options.Data_update IsNot Nothing Then .DataUpdate = Trigger_options.Data_update
            If Trigger_options.Integrity_period IsNot Nothing Then .Period = Trigger_options.Integrity_period
        End With
    End Sub

    ''' <summary>
    ''' Copies the set optional fields into the report control; unset ones keep their value.
    ''' </summary>
    Private Sub PathReportControlOptionalFields(Of SCL_Type)(ByVal Option_fields As cReport_Opt_fields, ByVal ReportCtrl As Object)
        If ReportCtrl.OptionFields Is Nothing Then
            ReportCtrl.OptionFields = Activator.CreateInstance(GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tReportControlOptFields", True))
        End If
        With ReportCtrl.OptionFields
            If Option_fields.Seq_num_included IsNot Nothing Then .SequenceNumber = Option_fields.Seq_num_included
            If Option_fields.Timestamp_included IsNot Nothing Then .TimeStamp = Option_fields.Timestamp_included
            If Option_fields.Dataset_included IsNot Nothing Then .DataSet = Option_fields.Dataset_included
            If Option_fields.Reason_code_included IsNot Nothing Then .ReasonCode = Option_fields.Reason_code_included
            If Option_fields.DataRef_included IsNot Nothing Then .DataReference = Option_fields.DataRef_included
            If Option_fields.EntryID_included IsNot Nothing Then .EntryIdentifier = Option_fields.EntryID_included
            If Option_fields.Config_revision_included IsNot Nothing Then .ConfigurationReference = Option_fields.Config_revision_included
        End With
    End Sub

    ''' <summary>
    ''' Takes the RptEnabled (client LNs) of each report control block of this IED from the SCL file
    ''' given with -SCL_CLIENT_LNS:, matched by logical device, logical node and block name.
    ''' </summary>
    Private Sub Patch_ReportControlBlock_RptEnabled(Of SCL_Type)(ByVal IEDDetails As cIEDDetails, ByVal APName As String, ByRef SCL As Object)
        Dim client_scl As Object = New Reader(Of SCL_Type)(m_SCL_with_ClientLNs_file).SCL_Data()
        Dim objServer As Object = Find_IED_server(Of SCL_Type)(SCL)
        If client_scl Is Nothing OrElse client_scl.IEDs Is Nothing OrElse objServer Is Nothing Then Return

        For Each IED In client_scl.IEDs
            If IED.Name = IEDDetails.IEDName AndAlso IED.AccessPoints IsNot Nothing Then
                For Each AP In IED.AccessPoints
                    If (String.IsNullOrEmpty(APName) OrElse AP.Name = APName) AndAlso AP.Items IsNot Nothing Then
                        For Each Srv In AP.Items
                            If Srv.LogicalDevices Is Nothing Then Continue For
                            For Each LD In Srv.LogicalDevices
                                Dim nodes As New List(Of Object)
                                If LD.LN0 IsNot Nothing Then nodes.Add(LD.LN0)
                                If LD.LNs IsNot Nothing Then nodes.AddRange(LD.LNs)
                                For Each LN In nodes
                                    If LN.ReportControls Is Nothing Then Continue For
                                    Dim LN_inst As String = If(LN Is LD.LN0, "LLN0", String.Concat(LN.Prefix, LN.Class, LN.Instance.ToString))
                                    Dim target As Object = Find_LogicalNode(objServer, LD.Instance, LN_inst)
                                    If target Is Nothing OrElse target.ReportControls Is Nothing Then Continue For
                                    For Each source_rcb In LN.ReportControls
                                        For Each r In target.ReportControls
                                            If Object.Equals(r.Name, source_rcb.Name) Then r.ReportEnabled = source_rcb.ReportEnabled
                                        Next
                                    Next
                                Next
                            Next
                        Next
                    End If
                Next
            End If
        Next
    End Sub
#End Region

End Class

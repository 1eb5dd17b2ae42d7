Imports MCLLib

Namespace SCL_Processor3_1

Partial Public Class cSCLExport3_1
    Inherits cSclMCL

#Region "Property Reserved Clients of Report Control Blocks"

  ''' <summary>
  ''' Add/remove the Private information element "IP of Reserved Client" for protocol 40
  ''' </summary>
  ''' <typeparam name="SCLType">this.SCL_Model; type of the SCL data model</typeparam>
  ''' <param name="MCLRCB">RCB as read from the SCL file</param>
  ''' <param name="SCLRCB">Associated RCB in the memory representation of the SCL data model, either SCL.Header.History(cnt).ReportControl or SCL.Communication.SubNetwork(sn).ConnectedAP(ca).ReportControl(cnt)</param>
  ''' <remarks>As of SCL edition 2.1 the data type "tClientLN" provides a description element only</remarks>
  Protected Overridable Sub PatchReportClientsPx40(Of SCLType)(ByVal MCLRCB As cReport_Control_Block, ByRef SCLRCB As Object)

    ' The count is held as Object, so every comparison and the array sizes below that use it are
    ' resolved at run time.
    Dim _PvtClientToRemove As Object = MCLRCB.RptEnabled_ed2.ReportClients.Count

    ' SCL 2003 >> SCL 2006 ' careful: do not change the order of operations!
    ' In case SCL.RptEnabled.ClientLN is empty and SCL.RptEnabled.Private contains private signals of reserved clients
    ' such as "IP of Reserved Client.1" add a (or multiple) new ClientLN item(s) as required
    ' The code below sets "Index" to the first (empty) item of SCL.RptEnabled.ClientLN array
    Dim Index As Integer = 0
    If SCLRCB.RptEnabled.ClientLN IsNot Nothing Then
      Index = SCLRCB.RptEnabled.ClientLN.Length
    End If

    If Not (_PvtClientToRemove = 0 AndAlso Index = 0) AndAlso SCLRCB.RptEnabled.Private IsNot Nothing Then
      ' Now patch the ClientLN array. For _PvtClientToRemove > 0 create a ClientLN entry and assign values form the
      ' "IP of Reserved Client.x" elements; afterwards delete all "IP of Reserved Client.x" elements
      ' Note that indices x may not contiguous in SCL.RptEnabled.Private arrray ;
      ' Caution: Array indices always start with 0, not 1, whereas the "xSuffix" as used in "IP of Reserved Client.x" starts with 1.
      Dim xSuffix As UInt32 = 0
      Dim _ElemCnt As UInt32 = 0
      Dim _SCLClientLNType As Type
      If _PvtClientToRemove > 0 Then
        For Each _Elem As Object In SCLRCB.RptEnabled.Private
          ' The Type is split at the dot. For example, "IP of Reserved Client.2" gives the base
          ' name "IP of Reserved Client" and suffix 2, which maps to ReportClients(1).
          Dim _Substr() As String = CStr(_Elem.Type).Split(CChar("."))
          If _Substr.Length > 1 AndAlso _Substr(0).StartsWith("IP") Then
            ' Entries are now "IP of Reserved Client.1"
            xSuffix = _Substr(1)
            ' Elements whose suffix is greater than the number of report clients keep their
            ' current text.
            If xSuffix <= _PvtClientToRemove Then
              Select Case _Substr(0)
                Case "IP of Reserved Client"
                  _Elem.Text = MCLRCB.RptEnabled_ed2.ReportClients(CInt(xSuffix - 1)).Address.IPAddress
                Case "IP-SUBNET of Reserved Client"
                  _Elem.Text = MCLRCB.RptEnabled_ed2.ReportClients(CInt(xSuffix - 1)).Address.SubNetMask
                Case "IP-GATEWAY of Reserved Client"
                  _Elem.Text = MCLRCB.RptEnabled_ed2.ReportClients(CInt(xSuffix - 1)).Address.Gateway
              End Select
            End If
          End If
          _ElemCnt += 1
        Next
      End If

      ' create a ClientLN entry for each client that's referenced in SCL.RptEnabled.Private, but not in SCL.RptEnabled.ClientLN
      If MCLRCB.RptEnabled_ed2.Max > 0 Then
        ' SCL.RptEnabled.Private does not contain an element "IP of Reserved Client.y" for each y between 1 and _PvtClientToRemove ;
        ' resp. MCL.RptEnabled_ed2.ReportClients.Count > SCL.RptEnabled.Private." IP of Reserved Client.x" for x = 1..._PvtClientToRemove range
        For i As UInt32 = 1 To MCLRCB.RptEnabled_ed2.Max
          ' Every client from 1 up to Max that has no "IP of Reserved Client.x" entry yet
          ' gets three new Private entries.
          If Array.FindIndex(Of tPrivate)(CType(SCLRCB.RptEnabled.Private, tPrivate()), _
                               Function(m) m IsNot Nothing AndAlso CStr(m.Type) = "IP of Reserved Client." + i.ToString()) < 0 Then
            AddReportClientElemsPx40(Of SCLType)(SCLRCB, MCLRCB, i)
          End If
          xSuffix = xSuffix + 1
        Next
      End If

      ' add ClientLN items to SCL.RptEnabled.ClientLN if necessary
      _SCLClientLNType = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace + ".tClientLN", True)
      ' The ClientLN array is sized to exactly the report client count. Array.Resize drops
      ' trailing items when the count is smaller than Index.
      If Index <> _PvtClientToRemove Then
        ' Increase size (or create) ClientLN array as required
        If Index = 0 Then
          ' The element type is taken from the SCL model assembly, so the array holds that model's
          ' tClientLN objects.
          SCLRCB.RptEnabled.ClientLN = CType(Array.CreateInstance(_SCLClientLNType, _PvtClientToRemove), Object)
        Else
          Array.Resize(SCLRCB.RptEnabled.ClientLN, _PvtClientToRemove)
        End If
      End If

      ' Existing items below Index are kept. Only the new slots from Index up to count minus one
      ' get fresh instances.
      If Index < _PvtClientToRemove Then
        ' Add missing ClientLN items if the size of the ClientLN array does not fit.
        For i As Integer = _PvtClientToRemove - 1 To Index Step -1
          Dim _nccc As New Cloner
          SCLRCB.RptEnabled.ClientLN(i) = _nccc.Create_copy(Activator.CreateInstance(_SCLClientLNType))
        Next
      End If

      ' Reset so xSuffix serves as a zero-based index into ReportClients. ClientLN now maps one to
      ' one onto the report clients.
      xSuffix = 0
      For Each _ClientLN As Object In SCLRCB.RptEnabled.ClientLN
        ' use _ClientLN to map from MCL ReportClient elements to SCL.RptEnabled.ClientLN items
        With MCLRCB.RptEnabled_ed2.ReportClients(CInt(xSuffix))
          _ClientLN.IedName = .IEDName
          ' An empty or missing APRef is stored as Nothing rather than as an empty string.
          If String.IsNullOrEmpty(.APRef) Then
            _ClientLN.ApRef = Nothing
          Else
            _ClientLN.ApRef = .APRef
          End If
          _ClientLN.LdInst = .LD_inst
          _ClientLN.Prefix = .LN_prefix
          _ClientLN.LnClass = .LN_class
          _ClientLN.LnInst = .LN_inst
          _ClientLN.Desc = .Description
        End With
        xSuffix += 1
      Next _ClientLN
    End If

  End Sub


  ''' <summary>
  ''' Appends the three IP, subnet and gateway Private entries for the one-based client number idx.
  ''' </summary>
  Protected Overridable Sub AddReportClientElemsPx40(Of SCLType)(ByRef SCLRCB As Object, ByRef MCLRCB As cReport_Control_Block, ByVal idx As UInt32)

    ' object in CRCB.RptEnabled.Private
    Dim _SCLPrivateValue1 As Object
    Dim _SCLPrivateValue2 As Object
    Dim _SCLPrivateValue3 As Object

    Dim _nccc As New Cloner

    Dim i1 As Object = idx.ToString()
    Dim RepClientsCount As Object = MCLRCB.RptEnabled_ed2.ReportClients.Count

    ' now add/change elements in SCLRCB.RptEnabled.Private:
    Dim SCLPrivateType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace + ".tPrivate", True)

    _SCLPrivateValue1 = Activator.CreateInstance(SCLPrivateType)
    _SCLPrivateValue1.Type = "IP of Reserved Client." + i1

    _SCLPrivateValue2 = Activator.CreateInstance(SCLPrivateType)
    _SCLPrivateValue2.Type = "IP-SUBNET of Reserved Client." + i1

    _SCLPrivateValue3 = Activator.CreateInstance(SCLPrivateType)
    _SCLPrivateValue3.Type = "IP-GATEWAY of Reserved Client." + i1

    If RepClientsCount >= idx Then
      ' add first three IP entries to SCL.RptEnabled.Private
      _SCLPrivateValue1.Text = MCLRCB.RptEnabled_ed2.ReportClients(idx - 1).Address.IPAddress
      _SCLPrivateValue2.Text = MCLRCB.RptEnabled_ed2.ReportClients(idx - 1).Address.SubNetMask
      _SCLPrivateValue3.Text = MCLRCB.RptEnabled_ed2.ReportClients(idx - 1).Address.Gateway
    Else
      ' SCL.RptEnabled.Private entries for reserved clients without attached IP data
      _SCLPrivateValue1.Text = "0.0.0.0"
      _SCLPrivateValue2.Text = "0.0.0.0"
      _SCLPrivateValue3.Text = "0.0.0.0"
    End If

    ' increase array size
    Dim SCLPrivateLength As Integer = SCLRCB.RptEnabled.Private.Length

    If SCLRCB.RptEnabled.Private Is Nothing Then
      SCLRCB.RptEnabled.Private = CType(Array.CreateInstance(SCLPrivateType, 1), Object)
    Else
      ' Three slots are appended, and SCLPrivateLength is the index of the first new one.
      Array.Resize(SCLRCB.RptEnabled.Private, SCLPrivateLength + 3)
    End If

    ' check whether an artifact of previous SCL version exists
    If Array.FindIndex(Of tPrivate)(CType(SCLRCB.RptEnabled.Private, tPrivate()), _
                         Function(m) m IsNot Nothing AndAlso CStr(m.Type) = CStr(_SCLPrivateValue1.Type)) < 0 Then
      ' If an entry with the same Type already exists, the new slot stays Nothing.
      SCLRCB.RptEnabled.Private(SCLPrivateLength) = _nccc.Create_copy(_SCLPrivateValue1)
    End If
    If Array.FindIndex(Of tPrivate)(CType(SCLRCB.RptEnabled.Private, tPrivate()), _
                         Function(m) m IsNot Nothing AndAlso CStr(m.Type) = CStr(_SCLPrivateValue2.Type)) < 0 Then
      SCLRCB.RptEnabled.Private(SCLPrivateLength + 1) = _nccc.Create_copy(_SCLPrivateValue2)
    End If
    If Array.FindIndex(Of tPrivate)(CType(SCLRCB.RptEnabled.Private, tPrivate()), _
                         Function(m) m IsNot Nothing AndAlso CStr(m.Type) = CStr(_SCLPrivateValue3.Type)) < 0 Then
      SCLRCB.RptEnabled.Private(SCLPrivateLength + 2) = _nccc.Create_copy(_SCLPrivateValue3)
    End If
  End Sub

  Protected Overridable Sub PatchReportClients(Of SCLType)(ByVal MCLRCB As cReport_Control_Block, ByRef SCLRCB As Object)
    ' See also SCLParser.vb
    ' SCL.RptEnabled_ed2.ReportClients corresponds to elements "IP of Reserved Client.x" in SCL.RptEnabled.Private
    ' * keep info in SCL.RptEnabl_ed2.ReportClients in sync with its counterparts SCL.RptEnabled.Private
    ' * keep all other data in sync (?)

    PatchReportClientDetails(Of SCLType)(MCLRCB, SCLRCB)

    ' This runs after the detail patch, so leftover single entries are cleared only once the
    ' reserved client data has been written.
    RemovePvtSingleClient(Of SCLType)(SCLRCB)

  End Sub

  Protected Overridable Sub CreatePrivateOfRsvClients(Of SCLType)(ByRef SCLRCB As Object, ByRef PvtRsvClient As Object)
    ' add an empty "FennoZa-ReservedClientsIPDetails" entry to SCL.RptEnabled.Private
    Dim _nccc As New Cloner
    ' Cleared first so the caller does not keep a reference from an earlier call.
    PvtRsvClient = Nothing

    Dim SCLPrivateType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace + ".tPrivate", True)
    Dim _NewPvtClient As Object = Activator.CreateInstance(SCLPrivateType)
    _NewPvtClient.Type = "FennoZa-ReservedClientsIPDetails"

    ' no SCL.RptEnabled.Private element for IP of reserved Clients is in SCL file: increase SCL.RptEnabled.Private array size by one and copy new element there
    If SCLRCB.RptEnabled.Private Is Nothing Then
      SCLRCB.RptEnabled.Private = CType(Array.CreateInstance(SCLPrivateType, 1), Object)
    Else
      Array.Resize(SCLRCB.RptEnabled.Private, SCLRCB.RptEnabled.Private.Length + 1)
    End If
    ' The new element always goes into the last slot, whether the array was created or grown.
    SCLRCB.RptEnabled.Private(SCLRCB.RptEnabled.Private.Length - 1) = _nccc.Create_copy(_NewPvtClient)
    ' now create the object we actually work with.
    PvtRsvClient = SCLRCB.RptEnabled.Private(SCLRCB.RptEnabled.Private.Length - 1)
  End Sub


  Protected Sub RemovePvtSingleClient(Of SCLType)(ByRef SCLRCB As Object)
    ' in SCL.RptEnabled.Private there should be no more single "IP of reserved Client.x" entries
    Dim i As UInt16 = 0

    If SCLRCB.RptEnabled.Private IsNot Nothing Then
      Dim iMax As UInt16 = SCLRCB.RptEnabled.Private.Length - 1
      ' The step is always 1, because i is still 0 here.
      Dim iStp As UInt16 = i + 1
      i = 0
      While i <= iMax
        Dim _Type As Object = SCLRCB.RptEnabled.Private(i).Type
        ' Only Types equal to the base names, without a ".x" suffix, match here. Suffixed entries
        ' are kept.
        Select Case _Type
          Case "IP of Reserved Client", _
                "IP-SUBNET of Reserved Client", _
                "IP-GATEWAY of Reserved Client"

            ' The slot is set to Nothing rather than removed, so the array length stays the same.
            SCLRCB.RptEnabled.Private(i) = Nothing
        End Select
        i += iStp
      End While
    End If
  End Sub

#End Region

End Class

End Namespace

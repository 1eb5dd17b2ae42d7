' Copies settings from MCL data into an SCL object graph that has already been built. Mapped
' signals become ExtRef entries under the Inputs of logical nodes. Publishing services update
' GOOSE addresses and GSE control blocks, and report definitions update matching ReportControls.
' Each method is generic over the SCL schema type: it finds the needed types by reflection in that
' type's namespace and uses late binding on Object, so one body serves several schema versions.
' Each method first finds the IED server and then the logical nodes, and it does nothing when no
' server is found.
Imports gPopup
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports SCL_Exporter.cSCL_Exporter
Imports SCL_Exporter.SCL_Importer.cSCL_Importer
Imports SCL_Exporter.FileFolders

Partial Public Class frmMain  ' SCL export
   Inherits System.Windows.Forms.Form

#Region "Constants"

#End Region

#Region "Private variables"

#End Region

#Region "Export related methods"

   ''' <summary>
   ''' Adds one ExtRef for each mapped signal whose source path splits into exactly four parts, read
   ''' as IED\LD\LN\attribute. The destination LD and LN choose the node that receives it, and
   ''' DestPath_DA becomes its InternalAddress.
   ''' </summary>
   Private Sub Patch_External_Binding(Of SCL_Type)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)

      Set_sub_status(My.Resources.SUB_STATUS_EXPORTING_EXTREF)
      If MCL.ExternalBinding.Mapped_signals.Length > 0 Then
         'Get the type definitions from the assembly
         Dim clsinputs As Type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tInputs", True)
         Dim clsextref As Type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tExtRef", True)
         ' Used here only to ask whether a data type is complex.
         Dim MCL_local As New MCLLib.cMCL(Nothing)

         Dim NameDesc As String = String.Empty
         Dim objServer As Object = Find_IED_server(Of SCL_Type)(SCL, NameDesc)
         If objServer IsNot Nothing Then
            Dim SCL_importer As New SCLLib.cSCL(m_ICD_file)

            For Each item In MCL.ExternalBinding.Mapped_signals
               Dim pathComp = item.SrcPath.Split("\"c)
               ' Paths with any other number of parts are skipped without notice.
               If pathComp.Length = 4 Then
                  Dim LN As Object = Find_LogicalNode(objServer, item.DestPath_LD, item.DestPath_LN)
                  If LN IsNot Nothing Then
                     'Does inputs exists
                     If LN.Inputs Is Nothing Then LN.Inputs = Activator.CreateInstance(clsinputs)

                     ' The array grows by one slot, so the new ExtRef always sits at the last
                     ' index, which the next lines use.
                     If LN.Inputs.ExtRefs Is Nothing Then
                        LN.Inputs.ExtRefs = Array.CreateInstance(clsextref, 1)
                     Else
                        Array.Resize(LN.Inputs.ExtRefs, LN.Inputs.ExtRefs.Length + 1)
                     End If

                     LN.Inputs.ExtRefs(LN.Inputs.ExtRefs.Length - 1) = Activator.CreateInstance(clsextref)

                     With LN.Inputs.ExtRefs(LN.Inputs.ExtRefs.Length - 1)
                        .InternalAddress = item.DestPath_DA

                        'Handle the signal path
                        .IEDName = pathComp(0)
                        .LogicalDeviceInstance = pathComp(1)
                        ' Splits the LN name into prefix, four-letter class and numeric instance.
                        ' For "PROTPTOC1" the result is prefix "PROT", class "PTOC" and instance
                        ' "1". For "XCBR1" the prefix is empty because \w+ needs at least one
                        ' character before the class.
                        Dim RgxPrefixMatch As New Regex("\w+(?=[A-Z]{4}[0-9])")
                        Dim RgxClassMatch As New Regex("[A-Z]{4}(?=[0-9])")
                        Dim RgxInstanceMatch As New Regex("(?<=[A-Z]{4})[0-9]+")
                        .LogicalNodePrefix = IIf(RgxPrefixMatch.Match(pathComp(2)).Success, RgxPrefixMatch.Match(pathComp(2)).Value, String.Empty)
                        .LogicalNodeClass = IIf(RgxClassMatch.Match(pathComp(2)).Success, RgxClassMatch.Match(pathComp(2)).Value, String.Empty)
                        .LogicalNodeInstance = IIf(RgxInstanceMatch.Match(pathComp(2)).Success, RgxInstanceMatch.Match(pathComp(2)).Value, String.Empty)
                        ' "LLN0" has only three letters before its digit, so all three patterns
                        ' fail. Its class is then set to the whole name, and the instance stays
                        ' empty.
                        If String.IsNullOrEmpty(.LogicalNodeClass) = True AndAlso pathComp(2).Equals("LLN0") Then
                           .LogicalNodeClass = pathComp(2)
                        End If

                        ' Complex types keep the whole fourth part as the DO name.
                        If MCL_local.Is_complex_datatype(item.DataType) Then
                           'Complex attribute, so only attribute name is requested
                           .DataObjectName = pathComp(3)
                        Else
                           'Simple attribute , so we need both DO & DA name
                           Dim pathExt = pathComp(3).Split("."c)
                           ' Every dotted part except the last goes into the DO name, and the last
                           ' becomes the DA. "A.phsA.cVal" gives DO "A.phsA" and DA "cVal". A name
                           ' with no dot sets only the DA.
                           For i As Integer = 0 To pathExt.Length - 2
                              .DataObjectName &= IIf(String.IsNullOrEmpty(.DataObjectName), "", ".") & pathExt(i)
                           Next
                           .DataAttributeName = pathExt(pathExt.Length - 1)
                        End If
                     End With
                  End If
               End If
            Next

         End If
      End If

   End Sub

   ''' <summary>
   ''' For each publishing service, first updates the matching GOOSE entry of the connected access
   ''' point, then the matching GSE control block in LN0.
   ''' </summary>
   Private Sub Patch_Publishing(Of SCL_Type)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)

      Set_sub_status(My.Resources.SUB_STATUS_EXPORTING_PUBLISHING)
      If MCL.Publishing.Services.Length > 0 Then
         'Get also GSE type
         Dim clslgn As Type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".LN0", True)
         Dim clsgsectrltype As Type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tGSEControlTypeEnum", True)

         Dim objServer As Object = Find_IED_server(Of SCL_Type)(SCL)
         Dim objCAP As Object = Find_ConnectedAP(SCL)
         If Not (objCAP Is Nothing Or objServer Is Nothing) Then
            For Each m In MCL.Publishing.Services
               For Each goose In objCAP.Goose
                  ' A GOOSE entry is matched on "LDinst\Name" against the communications control
                  ' block reference.
                  If goose.LogicalDeviceInstance & "\" & goose.Name = m.SCL_Communications_ControlBlock_ref Then
                     goose.MinimumTime.Value = m.MinTime
                     goose.MaximumTime.Value = m.MaxTime

                     ' The times are already written before this point. A matched entry without
                     ' addresses ends the search here.
                     If goose.Address Is Nothing Then Exit For
                     For Each address In goose.Address
                        Select Case address.Type
                           Case "MAC-Address"
                              address.Value = m.MACAddress
                           Case "APPID"
                              ' APPID is written as hex padded to four digits, so 1 becomes
                              ' "0001". VLAN-ID is padded to three digits, so 5 becomes "005".
                              ' PadLeft never shortens a longer value.
                              address.Value = Hex(m.AppID).PadLeft(4, "0"c)
                           Case "VLAN-ID"
                              address.Value = Hex(m.VLANIdentifier).PadLeft(3, "0"c)
                           Case "VLAN-PRIORITY"
                              address.Value = m.VLANPriority.ToString
                        End Select
                     Next
                     ' Only the first matching GOOSE entry is updated.
                     Exit For
                  End If
               Next

               'Let see if the SCL control blocks will match a controlblock
               Dim pathCB() As String = m.SCL_ControlBlock_Location.Split("\"c)
               Dim LN As Object = Find_LogicalNode(objServer, pathCB(0), pathCB(1))
               If LN IsNot Nothing Then
                  ' Only LN0 nodes are searched, since GSE controls live there.
                  If LN.GetType Is clslgn Then 'Can only be a GSE stored in a LN0
                     If LN.GSEControls IsNot Nothing Then
                        For Each GSE In LN.GSEControls
                           If GSE.Name = m.ControlBlock_Name Then
                              GSE.ApplicationIdentifier = m.GoID
                              GSE.ConfigurationRevision = m.ConfRev
                              ' Keeps only the text after the last "$". "LD0/LLN0$DS1" becomes
                              ' "DS1", and a name with no "$" is kept whole because LastIndexOf
                              ' returns -1.
                              GSE.DataSetName = m.DataSet.Substring(m.DataSet.LastIndexOf("$") + 1)
                              ' The MCL type is converted by name, so that name must exist in the
                              ' schema's tGSEControlTypeEnum or Parse throws.
                              GSE.Type = [Enum].Parse(clsgsectrltype, m.Type.ToString)

                              Exit For
                           End If
                        Next
                     End If
                  End If
               End If
            Next
         End If
      End If

   End Sub

   ''' <summary>
   ''' Runs only when report definitions exist and are marked configurable. Each definition updates
   ''' the first ReportControl with the same name in its LD/LN.
   ''' </summary>
   Private Sub Patch_ReportControlBlocks(Of SCL_Type)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)

      Set_sub_status(My.Resources.SUB_STATUS_EXPORTING_RCB)
      If MCL.ReportControlBlock.Definitions.Length > 0 AndAlso MCL.ReportControlBlock.Are_configurable Then
         Dim objServer As Object = Find_IED_server(Of SCL_Type)(SCL)
         If objServer IsNot Nothing Then
            'Let see if the SCL control blocks will match a controlblock
            For Each RCB As MCLLib.cReport_Control_Block In MCL.ReportControlBlock.Definitions
               Dim LN As Object = Find_LogicalNode(objServer, RCB.LD_inst, RCB.LN_inst)
               If LN IsNot Nothing Then
                  If LN.ReportControls IsNot Nothing Then
                     For Each r In LN.ReportControls
                        ' Object.Equals also compares names that are Nothing without throwing.
                        If Object.Equals(r.Name, RCB.Name) Then
                           r.ConfigurationRevision = RCB.ConfRev
                           r.DataSetName = RCB.Dataset.Substring(RCB.Dataset.LastIndexOf("$") + 1)
                           ' Schema 1.7 turns an empty report id into Nothing, so the attribute
                           ' stays unset. Schema 1.4 copies it as it is. Other versions leave it
                           ' untouched.
                           If m_SchemaVer = SCHEMA_VER1_7 Then
                              If RCB.Report_id = String.Empty Then
                                 r.ReportIdentifier = Nothing
                              Else
                                 r.ReportIdentifier = RCB.Report_id
                              End If
                           ElseIf m_SchemaVer = SCHEMA_VER1_4 Then
                              r.ReportIdentifier = RCB.Report_id
                           End If
                           ' Buffer time and integrity period only overwrite the existing values
                           ' when the MCL provides them.
                           If RCB.BufTime.HasValue Then r.BufferTime = RCB.BufTime
                           If RCB.IntgPd.HasValue Then r.IntegrityPeriod = RCB.IntgPd

                           ' Trigger options and optional fields are copied only when the
                           ' definition supplies them.
                           If RCB.Trigger_options IsNot Nothing Then
                              PathReportControlTriggerOptions(Of SCL_Type)(RCB.Trigger_options, r)
                           End If
                           If RCB.Option_fields IsNot Nothing Then
                              PathReportControlOptionalFields(Of SCL_Type)(RCB.Option_fields, r)
                           End If
                           ' Stops after the first ReportControl with a matching name.
                           Exit For
                        End If
                     Next

                  End If
               End If
            Next
         End If
      End If

   End Sub

#End Region

End Class

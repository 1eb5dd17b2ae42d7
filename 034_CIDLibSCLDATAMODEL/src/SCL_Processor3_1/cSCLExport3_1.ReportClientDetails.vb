' Rebuilds the report-enabled part of an exported report control block so its client logical nodes
' and reserved client addresses match the source model block. PatchReportClientDetails removes the
' old reserved-clients element from the matching private section and empties the ClientLN array.
' For each source report client it then calls PatchClientLN to append a ClientLN object, and
' PatchReservedClientIP to add an address entry to one reserved-clients element built in a local
' XmlDocument. A copy of that element is finally appended to the private section's element list.
Imports System.Xml
Imports System.Xml.XPath
Imports CIDLib.XMLTools
Imports CIDLib.ContainerTools
Imports SCLLib.DataAccess
Imports System.Runtime.Remoting.MetadataServices
Imports System.Reflection
Imports MCLLib
Imports CIDLib.SCL_DATA_MODEL.Base_SCL
Imports CommonsLib
Imports CIDLib.SCL_DATA_MODEL.SCL_Processor3_1
Imports System.Runtime.InteropServices
Imports System.Linq

Namespace SCL_Processor3_1


    Partial Class cSCLExport3_1

        Inherits cSclMCL

        Protected Overridable Sub PatchReportClientDetails(Of SCLType)(MCLRCB As cReport_Control_Block, ByRef SCLRCB As Object)

            Dim Cloner As New Cloner
            Dim DOM As New System.Xml.XmlDocument
            Dim ElementType As Type = GetType(XmlElement)
            Dim PrivElement As Object = Nothing

            Dim ElementIDX As UInt16 = 0
            Dim PrivateFound As Boolean = False
            Dim IPList As New List(Of String)

            ' The search stops at the first private element whose Type matches the
            ' reserved-clients string.
            If SCLRCB.RptEnabled.Private IsNot Nothing Then
                For Each PrivElement In SCLRCB.RptEnabled.Private
                    If PrivElement.Type = "FennoZa-ReservedClientsIPDetails" Then
                        PrivateFound = True
                        Exit For
                    End If
                Next
            End If

            If PrivateFound Then

                If PrivElement.Elements IsNot Nothing AndAlso PrivElement.Elements.Length > 0 Then


                    Dim ElemCount = PrivElement.Elements.Length - 1
                    Dim NBEl As UInt16 = ElemCount
                    ' Increm is computed while ElementIDX is still 0, so the scan steps one slot
                    ' at a time.
                    Dim Increm As UInt16 = ElementIDX + 1
                    ElementIDX = 0
                    While ElementIDX <= NBEl
                        If PrivElement.Elements(ElementIDX) IsNot Nothing AndAlso PrivElement.Elements(ElementIDX).LocalName = "ReservedClients" Then
                            If PrivElement.Elements(ElementIDX).NamespaceURI = "http://www.jaldemex.com/FennoZa/XMLSchema" Then
                                ' If this element is the only one, the array shrinks to length 0.
                                ' Otherwise the later elements move down one slot and the array
                                ' shrinks by one.
                                If ElemCount = 0 Then
                                    Array.Resize(PrivElement.Elements, 0)

                                Else
                                    ' With three elements (ElemCount 2) and a match at index 1,
                                    ' one element is copied from index 2 down to 1 and the array
                                    ' is resized to 2. A match at the last index copies nothing
                                    ' and just drops the final slot.
                                    Array.Copy(PrivElement.Elements, CInt(ElementIDX) + 1, PrivElement.Elements, CInt(ElementIDX), CInt(ElemCount) - CInt(ElementIDX))
                                    Array.Resize(PrivElement.Elements, CInt(ElemCount))

                                End If
                                ' Only the first matching element is removed, and leaving the loop
                                ' avoids indexing past the shortened array.
                                Exit While
                            End If
                        End If

                        ElementIDX = ElementIDX + Increm

                    End While

                End If

            End If


            If SCLRCB.RptEnabled.ClientLN IsNot Nothing Then

                ' ClientLN is emptied rather than set to Nothing, so with no source clients the
                ' block keeps an empty list and the old reserved-clients element stays removed.
                Array.Resize(SCLRCB.RptEnabled.ClientLN, 0)

            End If

            If MCLRCB.RptEnabled_ed2.ReportClients.Count > 0 Then

                If Not PrivateFound Then

                    CreatePrivateOfRsvClients(Of SCLType)(SCLRCB, PrivElement)

                End If

                Dim FennoZaRsvClients As XmlElement = DOM.CreateElement("FennoZa", "ReservedClients", "http://www.jaldemex.com/FennoZa/XMLSchema")


                For Each RptClientLN In MCLRCB.RptEnabled_ed2.ReportClients

                    PatchClientLN(Of SCLType)(RptClientLN, SCLRCB)

                    ' IPList carries the IED names already written, so a second client of the same
                    ' IED adds a ClientLN but no second address entry.
                    PatchReservedClientIP(Of SCLType)(RptClientLN, DOM, FennoZaRsvClients, IPList)

                Next

                If PrivElement.Elements Is Nothing Then

                    PrivElement.Elements = Array.CreateInstance(ElementType, 1)

                Else
                    Array.Resize(PrivElement.Elements, PrivElement.Elements.Length + 1)
                End If


                ' The new element fills the slot just added at the end, after any elements kept
                ' from the existing private section.
                PrivElement.Elements(PrivElement.Elements.Length - 1) = Cloner.Create_copy(FennoZaRsvClients)

            End If

        End Sub

        Protected Overridable Sub PatchClientLN(Of SCLType)(ClientLN As cReport_ClientLN, ByRef SCLRCB As Object)
            Dim Cloner As New Cloner

            ' The ClientLN type is looked up by name in SCLType's assembly and namespace; passing
            ' True makes a missing type throw instead of returning Nothing.
            Dim tClientLNType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tClientLN", True)
            Dim tClientLN As Object = Activator.CreateInstance(tClientLNType)
            With tClientLN

                .IedName = ClientLN.IEDName

                ' An empty access point reference is stored as Nothing rather than as an empty
                ' string.
                If String.IsNullOrEmpty(ClientLN.APRef) Then

                    .apRef = Nothing

                Else

                    .apRef = ClientLN.APRef

                End If

                .ldInst = ClientLN.LD_inst
                .prefix = ClientLN.LN_prefix
                .lnClass = ClientLN.LN_class
                .lnInst = ClientLN.LN_inst
                .desc = ClientLN.Description

            End With

            If SCLRCB.RptEnabled.ClientLN Is Nothing Then
                ' The first entry creates a one-slot array of the looked-up type, and later
                ' entries grow it by one, so order follows the source clients.
                SCLRCB.RptEnabled.ClientLN = Array.CreateInstance(tClientLNType, 1)
            Else
                Array.Resize(SCLRCB.RptEnabled.ClientLN, SCLRCB.RptEnabled.ClientLN.Length + 1)
            End If
            SCLRCB.RptEnabled.ClientLN(SCLRCB.RptEnabled.ClientLN.Length - 1) = Cloner.Create_copy(tClientLN)

        End Sub

        Protected Sub PatchReservedClientIP(Of SCLType)(ClientLN As cReport_ClientLN, ByRef Doc As XmlDocument, ByRef RsvClientsParent As XmlElement, ByRef IEDList As List(Of String))


            ' Only the first client for each IED name contributes an address; later clients with
            ' other addresses are ignored.
            If Not IEDList.Contains(ClientLN.IEDName) Then

                Dim RsvClientIPEl As XmlElement = Doc.CreateElement("FennoZa", "ReservedClient", RsvClientsParent.NamespaceURI)
                ' Each attribute node is created empty first, then given its value by
                ' SetAttribute.
                RsvClientIPEl.SetAttributeNode("iedName", "")
                RsvClientIPEl.SetAttribute("iedName", ClientLN.IEDName)

                RsvClientIPEl.SetAttributeNode("ipAddress", "")
                RsvClientIPEl.SetAttribute("ipAddress", ClientLN.Address.IPAddress)

                RsvClientIPEl.SetAttributeNode("subnetMask", "")
                RsvClientIPEl.SetAttribute("subnetMask", ClientLN.Address.SubNetMask)

                RsvClientIPEl.SetAttributeNode("gateway", "")
                RsvClientIPEl.SetAttribute("gateway", ClientLN.Address.Gateway)

                RsvClientsParent.AppendChild(RsvClientIPEl)
                IEDList.Add(ClientLN.IEDName)

            End If

        End Sub

    End Class

End Namespace

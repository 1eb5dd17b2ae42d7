' Copies the communication settings of an MCL configuration into an SCL object graph. The graph is
' handled late-bound, so one routine serves both schema versions. The subnetwork name and the
' connected access point's media, addresses and private elements are overwritten in place, and a
' TCP keepalive private element is prepended if none existed. For rejuvenated configurations, each
' GOOSE entry's private elements are then refreshed from its matching publishing service. The IED
' server timeout is set last, whether or not a subnetwork was found.
Option Explicit On

Imports System.Runtime.CompilerServices
Imports MCLLib
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' SCL is typed Object, so members such as Name, Private and Goose are resolved at run time;
    ''' SCL_Type is only passed on to Find_IED_server.
    ''' </summary>
    Private Sub Patch_Communications(Of SCL_Type)(ByVal MCL As cMCLData, ByRef SCL As Object)
        Dim Obj As Object

        Set_sub_status(My.Resources.SUB_STATUS_EXPORTING_COMMS)
        Dim subNet = Find_SubNetwork(SCL)
        If subNet IsNot Nothing Then
            Dim r = MCL.CommunicationsConfig
            ' An empty or missing name leaves the subnetwork's existing name unchanged.
            If Not String.IsNullOrEmpty(r.Subnetwork_name) Then
                subNet.Name = r.Subnetwork_name
            End If

            Dim ConnectedAP = Find_ConnectedAP(SCL)
            If ConnectedAP IsNot Nothing Then
                If ConnectedAP.PhysicalConnections IsNot Nothing Then
                    ' Only the first physical connection is edited; its P entries are matched by
                    ' Type, and entries of any other type keep their values.
                    For Each p In ConnectedAP.PhysicalConnections(0).P
                        Dim element = p.Type
                        If element = "Type" Then
                            ' Fibre (FOC) gives Type FOC with an ST plug. Every other media value
                            ' gives 10BaseT with RJ45.
                            If r.DefaultMedia = MediaType.FOC Then
                                p.Value = "FOC"
                            Else
                                p.Value = "10BaseT"
                            End If
                        ElseIf element = "Plug" Then
                            If r.DefaultMedia = MediaType.FOC Then
                                p.Value = "ST"
                            Else
                                p.Value = "RJ45"
                            End If
                        End If
                    Next
                End If

                If ConnectedAP.Address IsNot Nothing Then
                    ' IP, IP-SUBNET and IP-GATEWAY entries take the primary Ethernet addresses;
                    ' any other address type is left untouched.
                    For Each p In ConnectedAP.Address
                        Dim element = p.Type
                        If element = "IP" Then
                            p.Value = r.Addresses.IPAddress
                        ElseIf element = "IP-SUBNET" Then
                            p.Value = r.Addresses.SubNetMask
                        ElseIf element = "IP-GATEWAY" Then
                            p.Value = r.Addresses.Gateway
                        End If
                    Next
                End If

                ' Records whether an existing TCP Keepalive element was updated, so that a new one
                ' is added only when none was present.
                Dim keepalive As Object = False

                If ConnectedAP.Private IsNot Nothing Then
                    ' Private entries hold their value in Text rather than Value; the 2nd-* types
                    ' take the second Ethernet port settings and subnet name.
                    For Each p In ConnectedAP.Private
                        Dim element = p.Type
                        If element = "TCP Keepalive" Then
                            p.Text = r.TCPKeepAlive
                            keepalive = True
                        ElseIf element = "2nd-IP" Then
                            p.Text = r.AddrEth2.IPAddress
                        ElseIf element = "2nd-IP-SUBNET" Then
                            p.Text = r.AddrEth2.SubNetMask
                        ElseIf element = "2nd-IP-GATEWAY" Then
                            p.Text = r.AddrEth2.Gateway
                        ElseIf element = "2nd-SUBNET-NAME" Then
                            p.Text = r.SubNet2Name
                        End If
                    Next
                End If

                If Not keepalive Then
                    ' The private element class differs by schema, so the list must use the
                    ' processor type that matches m_SchemaVer; every version other than
                    ' SCHEMA_VER1_4 takes the 1.7 type.
                    If m_SchemaVer.Equals(SCHEMA_VER1_4) Then
                        Dim t As New List(Of SCL_Exporter.SCL_Processor1_4.tPrivate)
                        ' The new keepalive element goes first and any existing private elements
                        ' follow; the resulting array replaces the original.
                        t.Add(New SCL_Exporter.SCL_Processor1_4.tPrivate With {
                          .Text = CStr(MCL.CommunicationsConfig.TCPKeepAlive),
                          .Type = "TCP Keepalive"
                          })

                        If ConnectedAP.Private IsNot Nothing Then
                            t.AddRange(ConnectedAP.Private)
                        End If

                        ConnectedAP.Private = t.ToArray
                    Else
                        Dim t As New List(Of SCL_Exporter.SCL_Processor1_7.tPrivate)
                        t.Add(New SCL_Exporter.SCL_Processor1_7.tPrivate With {
                          .Text = CStr(MCL.CommunicationsConfig.TCPKeepAlive),
                          .Type = "TCP Keepalive"
                          })

                        If ConnectedAP.Private IsNot Nothing Then
                            t.AddRange(ConnectedAP.Private)
                        End If

                        ConnectedAP.Private = t.ToArray
                    End If
                End If

                ' GOOSE private elements are refreshed only for rejuvenated configurations that
                ' actually contain GOOSE entries.
                If MCL.IsRejuvenated AndAlso ConnectedAP.Goose IsNot Nothing Then
                    For Each gooseApp In ConnectedAP.Goose
                        If m_SchemaVer.Equals(SCHEMA_VER1_4) Then
                            Dim t As New List(Of SCL_Exporter.SCL_Processor1_4.tPrivate)
                            If gooseApp.Private IsNot Nothing Then
                                t.AddRange(gooseApp.Private)
                            End If

                            ' A service matches when its MsgName equals the trimmed GOOSE name and
                            ' its Instance equals the trimmed LogicalDeviceInstance converted by
                            ' CUInt. For example, name " GCB1 " with instance " 2 " matches
                            ' MsgName "GCB1" and Instance 2. A non-numeric instance makes CUInt
                            ' throw.
                            Dim service As Object = MCL.Publishing.Services.Where(Function(x) (CStr(gooseApp.Name).Trim.Equals(x.MsgName) AndAlso x.Instance = CUInt(CStr(gooseApp.LogicalDeviceInstance).Trim))).ToArray
                            ' Zero matches and several matches are treated alike: the elements are
                            ' updated from a newly constructed cService instead of being left as
                            ' they were.
                            If service IsNot Nothing AndAlso service.Length = 1 Then
                                Dim s = service(0)
                                UpdateGSEPrivateElements(t, s)
                            Else
                                UpdateGSEPrivateElements(t, New cService)
                            End If

                            gooseApp.Private = t.ToArray
                        Else
                            Dim t As New List(Of SCL_Exporter.SCL_Processor1_7.tPrivate)
                            If gooseApp.Private IsNot Nothing Then
                                t.AddRange(gooseApp.Private)
                            End If

                            ' This uses the same matching and fallback as the 1.4 branch, with the
                            ' 1.7 element type.
                            Dim service As Object = MCL.Publishing.Services.Where(Function(x) (CStr(gooseApp.Name).Trim.Equals(x.MsgName) AndAlso x.Instance = CUInt(CStr(gooseApp.LogicalDeviceInstance).Trim))).ToArray
                            If service IsNot Nothing AndAlso service.Length = 1 Then
                                Dim s = service(0)
                                UpdateGSEPrivateElements(t, s)
                            Else
                                UpdateGSEPrivateElements(t, New cService)
                            End If

                            gooseApp.Private = t.ToArray
                        End If
                    Next
                End If
            End If
            r = Nothing
        End If

        ' A Nothing result from Find_IED_server skips the timeout update.
        Obj = Find_IED_server(Of SCL_Type)(SCL, "")
        If Obj IsNot Nothing Then
            Obj.Timeout = MCL.CommunicationsConfig.Timeout
        End If
    End Sub
End Class

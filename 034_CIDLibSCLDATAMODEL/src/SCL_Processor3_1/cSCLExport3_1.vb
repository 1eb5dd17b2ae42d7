' Builds the output of an export from the MCL data model into an SCL document. It has two parts.
' The first is a set of formatters that turn a mapped signal's fields into text. The second is a
' set of overrides that patch an SCL object graph in place: its header, its communications
' settings, its functional-constraint lookup and its IED name. Option Strict is off, so SCL
' elements can be passed around as Object and their members resolved at run time. Each patch step
' first raises a status message and then records its section name in m_LastProcessedSection.
Option Strict Off
Imports MCLLib
Imports SCLLib
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
	'''<summary>
	'''Class which handles the export of the MCL to SCL
	'''</summary>
	Partial Public Class cSCLExport3_1
		Inherits cSclMCL

#Region "Member Variables"
        Protected m_NewFileID As String = ""
        Protected ExtBndName As String = ""
        Private m_Report As New ArrayList()
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns the new MCL template file representing the mapped SCL file
        ''' </summary>
        Public Property NewFileID() As String
            Get
                Return m_NewFileID
            End Get
            Private Set(ByVal value As String)
                ' The setter is private, so only code inside this class can change the file ID.
                m_NewFileID = value
            End Set
        End Property
#End Region

#Region "Signal Formatting"
        Protected Function FormatConfStatus(ByVal MappedSignal As cSignal) As String
            ' The filter result goes through Int16 before it becomes text, so a Boolean result is
            ' written as "1" or "0" rather than "True" or "False".
            Return Convert.ToInt16(cMCLFilter.IsExtSignalFullyConfigured(MappedSignal)).ToString()
        End Function

        Protected Function FormatMACAddr(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.MACAddress
        End Function

        Protected Function FormatAppID(ByVal MappedSignal As cSignal) As String
            ' This writes the AppID in lowercase hexadecimal with no prefix, so an AppID of 4096
            ' becomes "1000".
            Return Convert.ToString(CLng(MappedSignal.AppID), 16)
        End Function

        Protected Function FormatConfRev(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.ConfRev.ToString()
        End Function

        Protected Function FormatDataObjIdx(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.DataObjectIndex.ToString()
        End Function

        Protected Function FormatElmIdx(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.DataAttributeIndex.ToString()
        End Function

        Protected Function FormatDataType(ByVal MappedSignal As cSignal) As String
            ' The "d" format writes the value as a decimal number, so an enum comes out as its
            ' underlying integer rather than its member name.
            Return String.Format("{0:d}", cSCL.GetDataTypeFromEnumGSEBaseType(MappedSignal.DataType))
        End Function

        Protected Function FormatQualObjFlag(ByVal MappedSignal As cSignal) As String
            ' The flag goes through Int16 before it becomes text, so a Boolean flag is written as
            ' "1" or "0".
            Return Convert.ToInt16(MappedSignal.QualObjectFlag).ToString()
        End Function

        Protected Function FormatQualObjIdx(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.QualObjectIndex.ToString()
        End Function

        Protected Function FormatQualElmIdx(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.QualAttributeIndex.ToString()
        End Function

        Protected Function FormatExpr(ByVal MappedSignal As cSignal) As String
            Return String.Format("{0:d}", MappedSignal.Expression)
        End Function

        Protected Function FormatTargetVal(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.TargetValue.ToString()
        End Function

        Protected Function FormatQualMask(ByVal MappedSignal As cSignal) As String
            ' The mask is shifted right by cSCL.QualBitShift and then written in binary; for
            ' example, a shift of 2 turns a mask of 12 into 3, written "11".
            Return Convert.ToString(CLng(MappedSignal.Quality_mask >> cSCL.QualBitShift), 2)
        End Function

        Protected Function FormatDefVal(ByVal MappedSignal As cSignal) As String
            Return String.Format("{0:d}", MappedSignal.DefaultValue)
        End Function
#End Region

#Region "SCL Patching"
        ''' <summary>
        ''' Collects a logical node's DOIs whose names match InRefN, where N starts with a non-zero
        ''' digit, in a list keyed by DOI name. The list is sorted by string comparison, so
        ''' "InRef10" comes before "InRef2". IsMatch is not anchored, so the pattern can match
        ''' anywhere inside a name. SortedList.Add throws on a duplicate key, so two DOIs with the
        ''' same name cause an exception.
        ''' </summary>
        Protected Overridable Function FindMappedDOs(ByRef LN As Object) As SortedList(Of String, Object)
            Dim MappedDOs As New SortedList(Of String, Object)
            Dim InRefPattern As Object = "InRef" & "[1-9][0-9]*"
            Dim DOName As String

            For Each DOI As Object In LN.DOI
                DOName = DOI.name
                If Regex.IsMatch(DOName, InRefPattern) Then
                    MappedDOs.Add(DOName, DOI)
                End If
            Next

            Dim AnInPattern As Object
            ' AnInN data objects are added only when the node's prefix, class and instance, joined
            ' together, equal "GosGGIO3"; every other node yields only InRef entries.
            If String.Concat(LN.Prefix, LN.lnClass, LN.Inst.ToString()) = "GosGGIO3" Then
                AnInPattern = "AnIn" & "[1-9][0-9]*"
                For Each DOI As Object In LN.DOI
                    Dim AnInName As String = DOI.name
                    If Regex.IsMatch(AnInName, AnInPattern) Then
                        MappedDOs.Add(AnInName, DOI)
                    End If
                Next
            End If

            Return MappedDOs
        End Function

        Protected Overrides Sub PatchSCLHeader(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)
            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_SCL_HEADER)
            m_LastProcessedSection = "SCL Header"
            Try
                Dim HeaderID As String = String.Empty
                ' The file name returned here is not stored anywhere.
                cHelper.GetFileName(m_OutputFile)
                HeaderID = MCL.IEDDetails.SCLID
                ' IndexOf finds the first "(edited)", so "ABC(edited)" becomes "ABC"; if the
                ' marker also appears earlier in the ID, the text is cut at that earlier point.
                If HeaderID.EndsWith("(edited)") Then
                    HeaderID = HeaderID.Substring(0, HeaderID.IndexOf("(edited)"))
                End If
                Dim HeaderVersion As String = MCL.IEDDetails.SCLVersion
                If HeaderVersion.EndsWith("(edited)") Then
                    HeaderVersion = HeaderVersion.Substring(0, HeaderVersion.IndexOf("(edited)"))
                End If
                ' The revision is copied as it is, without removing the marker.
                Dim HeaderRevision As String = MCL.IEDDetails.SCLRevision_ed2
                SCL.Header.id = HeaderID
                SCL.Header.version = HeaderVersion
                SCL.Header.revision = HeaderRevision
            Catch ex As Exception
            End Try
        End Sub

        Protected Overrides Sub PatchCommunications(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)
            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_COMMS)
            m_LastProcessedSection = "Communications"
            Dim SubNetwork As Object = FindSubNetwork(SCL)
            Dim Server As Object

            If SubNetwork IsNot Nothing Then
                With MCL.CommunicationsConfig
                    ' An empty subnetwork name in the MCL leaves the existing SCL name unchanged.
                    If Not String.IsNullOrEmpty(.Subnetwork_name) Then
                        SubNetwork.Name = .Subnetwork_name
                    End If
                    Dim ConnectedAP As Object = FindConnectedAP(SCL)
                    If ConnectedAP IsNot Nothing Then
                        If ConnectedAP.Address IsNot Nothing Then
                            ' Address entries are matched by their Type, and only IP, IP-SUBNET
                            ' and IP-GATEWAY are overwritten; entries of any other type keep their
                            ' values.
                            For Each P As Object In ConnectedAP.Address.P
                                Select Case P.Type
                                    Case "IP"
                                        P.Value = .Addresses.IPAddress
                                    Case "IP-SUBNET"
                                        P.Value = .Addresses.SubNetMask
                                    Case "IP-GATEWAY"
                                        P.Value = .Addresses.Gateway
                                End Select
                            Next
                        End If
                        If ConnectedAP.Private IsNot Nothing Then
                            For Each Pvt As Object In ConnectedAP.Private
                                Select Case Pvt.Type
                                    Case "TCP Keepalive"
                                        Pvt.Text = .TCPKeepAlive
                                    Case "2nd-IP"
                                        Pvt.Text = .AddrEth2.IPAddress
                                    Case "2nd-IP-SUBNET"
                                        Pvt.Text = .AddrEth2.SubNetMask
                                    Case "2nd-IP-GATEWAY"
                                        Pvt.Text = .AddrEth2.Gateway
                                    Case "2nd-SUBNET-NAME"
                                        Pvt.Text = .SubNet2Name
                                    Case "FennoZa-VlanDetails"
                                        ' The configuration is serialized to an XML string and
                                        ' parsed, and its root element replaces the private
                                        ' entry's child elements as a one-element array. LoadXml
                                        ' throws if the string is not well-formed XML, and this
                                        ' method does not catch that.
                                        Dim VlanXml As String = .SerializeVLANsConfig()
                                        Dim VlanDoc As New XmlDocument()
                                        VlanDoc.LoadXml(VlanXml)
                                        Dim VlanElms(0) As XmlElement
                                        VlanElms(0) = VlanDoc.DocumentElement
                                        Pvt.Elements = VlanElms
                                    Case "FennoZa-PortAssignmentDetails"
                                        Dim PortXml As String = .SerializePortAssignmentsConfig()
                                        Dim PortDoc As New XmlDocument()
                                        PortDoc.LoadXml(PortXml)
                                        Dim PortElms(0) As XmlElement
                                        PortElms(0) = PortDoc.DocumentElement
                                        Pvt.Elements = PortElms
                                End Select
                            Next
                        End If
                    End If
                End With
            End If

            ' The server timeout is set even when no subnetwork was found.
            Server = FindIEDServer(Of SCLType)(SCL, "")
            If Server IsNot Nothing Then
                Server.Timeout = MCL.CommunicationsConfig.Timeout
            End If
        End Sub

        ''' <summary>
        ''' Maps a functional-constraint code to the tFCEnum member whose XmlEnum name equals it,
        ''' using a case-sensitive comparison. Every member is expected to carry an XmlEnum
        ''' attribute, because element (0) is read directly. A code that matches no member,
        ''' including Nothing, falls back to StatusInformation.
        ''' </summary>
        Protected Overrides Function GetFCEnumeratedValue(ByVal FC As String) As Object
            For Each FCValue As [Enum] In [Enum].GetValues(GetType(tFCEnum))
                Dim EnumAttr As XmlEnumAttribute = CType(FCValue.GetType().GetField(FCValue.ToString("G")).GetCustomAttributes(GetType(XmlEnumAttribute), False)(0), XmlEnumAttribute)
                If String.Equals(FC, EnumAttr.Name) Then
                    Return FCValue
                End If
            Next
            Return tFCEnum.StatusInformation
        End Function

        Protected Overrides Sub PatchIEDName(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)
            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_IED_NAME)
            m_LastProcessedSection = "IED Name"
            ' Inside GetType, SCL names the SCLLib type, not the parameter. Only that exact type
            ' argument is handled; any other type argument throws NotImplementedException.
            If GetType(SCLType) Is GetType(SCL) Then
                cIEDHelper.RenameIED(SCL.IED(0), MCL.IEDDetails.IEDName)
            Else
                Throw New NotImplementedException("Passed schema version not supported...")
            End If

            ' Only the first ConnectedAP of the first SubNetwork receives the new IED name. The
            ' check covers a missing array but not an empty one.
            If SCL.Communication.SubNetwork IsNot Nothing AndAlso SCL.Communication.SubNetwork(0).ConnectedAP IsNot Nothing Then
                SCL.Communication.SubNetwork(0).ConnectedAP(0).IEDName = MCL.IEDDetails.IEDName
            End If
        End Sub
#End Region

    End Class
End Namespace

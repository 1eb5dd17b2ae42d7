Option Strict On
Option Explicit On
Imports System.Linq

''' <summary>
''' class for all functions for filtering common mcl data
''' </summary>
''' <remarks></remarks>
Public Class cMCLFilter

  ''' <summary>
  ''' Values rise with the amount of configuration, so NOT_CONF &lt; PARTIALLY_CONF &lt;
  ''' FULLY_CONF.
  ''' </summary>
  Public Enum GoCBConf
    NOT_CONF
    PARTIALLY_CONF
    FULLY_CONF
  End Enum

#Region "Object constructors"

  Public Sub New()

  End Sub

#End Region

#Region "Class functions"


  ''' <summary>
  ''' copy the input into the output, the copy operation will copy all configured elements and filter out all that are not configured for export
  ''' </summary>
  ''' <param name="Input"></param>
  ''' <param name="Output"></param>
  ''' <remarks>Use this filter when converting to MCL formats that uses element selectors in order to select what information to export e.g. Data attribute lists in SMD.</remarks>
  Public Sub FilterMCLData(ByVal Input As cMCLData, ByRef Output As cMCLData)

    Output.Version = DirectCast(Input.Version.Clone(), cMCL_Version_info)
    Output.IEC_Ed = Input.IEC_Ed


    Filter_IEDDetails(Input, Output)

    Filter_Ethernet(Input, Output)

    Filter_SNTP(Input, Output)

    Filter_Publishing(Input, Output)

    Filter_ExternalBinding(Input, Output)

    Filter_Dataset_definitions(Input, Output)

    Filter_RCB_Configurations(Input, Output)

    Filter_Control_objects(Input, Output)

    Filter_Conf_DA(Input, Output)

    Filter_Measurements(Input, Output)

    ' Sample value subscribing is copied only when the IED supports it. Otherwise Output keeps
    ' its own.
    If Input.IEDDetails.PBSupported = True Then
      Output.SampleValueSubscribing = DirectCast(Input.SampleValueSubscribing.Clone(), cSMV_Configurations)

    End If

  End Sub

  ''' <summary>
  ''' Edition 2 variant: SNTP, publishing and report control blocks are copied whole, without
  ''' dropping unused entries.
  ''' </summary>
  Public Sub FilterMCLDataEd2(ByVal Input As cMCLData, ByRef Output As cMCLData)

    Output.Version = DirectCast(Input.Version.Clone(), cMCL_Version_info)
    Output.IEC_Ed = Input.IEC_Ed

    Output.SetVirtualInputsLN(Input.GetVirtualInputsLN())
    Output.SetUnqCtrlLN(Input.GetUnqCtrlLN())
    Output.SetAnalogInputsLN(Input.GetAnalogInputsLN())

    ' MUDefinitions is cloned whenever Definitions is present, so it must not be Nothing then.
    ' Output.SampleValueSubscribing must already exist.
    If (Input.SampleValueSubscribing IsNot Nothing) AndAlso (Input.SampleValueSubscribing.Definitions IsNot Nothing) Then

      ' Array.Clone is shallow, so the copied arrays share their element objects with Input.
      Output.SampleValueSubscribing.Definitions = DirectCast(Input.SampleValueSubscribing.Definitions.Clone(), cSample_Value_Subscribing())
      Output.SampleValueSubscribing.MUDefinitions = DirectCast(Input.SampleValueSubscribing.MUDefinitions.Clone(), cMU_Definition())

    End If

    Filter_IEDDetails(Input, Output)

    Filter_Ethernet(Input, Output)

    Output.SNTPConfig = DirectCast(Input.SNTPConfig.Clone(), cSNTPConfig)
    Output.Publishing = DirectCast(Input.Publishing.Clone(), cPublishing)

    Filter_ExternalBinding(Input, Output)

    Filter_Dataset_definitions(Input, Output)

    Output.ReportControlBlock = DirectCast(Input.ReportControlBlock.Clone(), cRCB_Configurations)

    Filter_Control_objects(Input, Output)

    Filter_Conf_DA(Input, Output)

    Filter_Measurements(Input, Output)

  End Sub

  Public Function SNTPServerUsed(ByVal Server As cSNTPServer) As Boolean
    ' the sntp server is marked as used if the IP address is greater than 0
    Dim used As Boolean = False

    If CULng(DecodeIPAddressAsUInt32(Server.IPAddress)) > 0UI Then
      used = True

    End If

    Return used
  End Function

  ''' <summary>
  ''' Checks if it exists any information about this GOCB that is valid for an IED specification
  ''' </summary>
  ''' <param name="Service"></param>
  ''' <param name="IEDName">The intended IEDName of this GCB. If name is empty or the string "TEMPLATE", then the control block is interpret to be a control template block prepared for a LN specification.</param>
  ''' <returns>If any information is available true, else false</returns>
  ''' <remarks></remarks>
  Public Function GoCB_Used(ByVal Service As cService, Optional ByVal IEDName As String = "") As Boolean
    'Checks if ANY INFORMATION is stored about a specific GOCB
    Dim Go_ID_AlreadyConfigured As Boolean = False
    Dim used As Boolean = False

    If Not String.IsNullOrEmpty(IEDName) Then
      ' GOOSE uses "$GO$" and every other service type uses "$GS$".
      Dim Gocb_string As String = CStr(IIf(Service.Type = eCommsService.GOOSE, "$GO$", "$GS$"))
      ' GCBName must split on "\" into at least three parts, or the indexing below throws.
      Dim GCBNameArray() As String = Service.GCBName.Split(CChar("\"))

      ' Builds the default GoID. For example, IEDName "IED1" with GCBName "LD0\LLN0\gcb01" gives
      ' "IED1LD0/LLN0$GO$gcb01". A GoID equal to this default is not counted as information.
      Go_ID_AlreadyConfigured = String.Equals(IEDName & GCBNameArray(0) & "/" & GCBNameArray(1) & Gocb_string & GCBNameArray(2), Service.GoID)

      If Not Go_ID_AlreadyConfigured Then
        ' The same default built with "TEMPLATE" in place of the IED name is also not counted as
        ' information.
        Go_ID_AlreadyConfigured = String.Equals("TEMPLATE" & GCBNameArray(0) & "/" & GCBNameArray(1) & Gocb_string & GCBNameArray(2), Service.GoID)
      End If

    End If

    ' Any single field is enough to mark the block as used. When IEDName is empty, any non-empty
    ' GoID counts, even a default one.
    If (Service.AppID > 0US) Or
      (Service.AppID2 > 0US) Or
      (Not String.IsNullOrEmpty(Service.GoID) AndAlso Not Go_ID_AlreadyConfigured) Or
      (Service.ConfRev > 0L) Or
      Not String.IsNullOrEmpty(Service.DataSet) Then

      used = True
    End If


    Return used
  End Function

  ''' <summary>
  ''' Checks if it all information about this GOCB (Interface 1) that is valid for an IED specification
  ''' </summary>
  ''' <param name="Service"></param>
  ''' <returns>If information is fully configured true, else false</returns>
  ''' <remarks></remarks>
  Public Function IsRejGoCBNetworkFullyConf(ByVal Service As cService) As Boolean
    Dim used As Boolean = False

    ' Interface 1 counts only when AppID, MACAddress and bPublishIx1 are all set. Otherwise the
    ' result comes from interface 2 alone.
    If (Service.AppID > 0US) AndAlso (Not String.IsNullOrEmpty(Service.MACAddress)) Then
      used = True
    End If

    If used = True Then
      used = Service.bPublishIx1
      If used = False Then
        used = IsGoCBInterface2FullyConf(Service)
      End If
    Else
      used = IsGoCBInterface2FullyConf(Service)
    End If

    Return used
  End Function

  ''' <summary>
  ''' Checks if it all information about this GOCB (Interface 2) that is valid for an IED specification
  ''' </summary>
  ''' <returns>If information is fully configured true, else false</returns>
  ''' <remarks></remarks>
  Public Function IsGoCBInterface2FullyConf(ByVal Service As cService) As Boolean
    Dim used As Boolean = False

    If (Service.AppID2 > 0US) _
      AndAlso (Not String.IsNullOrEmpty(Service.MACAddress2)) _
      AndAlso (Service.bPublishIx2 = True) Then

      used = True
    End If

    Return used
  End Function

  ''' <summary>
  ''' Checks if it all information about this GOCB is configured according to IED Capability description 6_1
  ''' </summary>
  ''' <param name="Service"></param>
  ''' <param name="IEDName">The intended IEDName of this GCB. If name is empty or the string "TEMPLATE", then the control block is interpret to be a control template block prepared for a LN specification.</param>
  ''' <returns>Not configured if no information is stored about the RCB. Partially configured if some information is stored about the RCB. Fully configured if information is stored that at least contains all mandatory information of the RCB.</returns>
  ''' <remarks></remarks>
  Public Function CheckGoCBConfiguration(ByVal Service As cService, Optional ByVal IEDName As String = "") As GoCBConf
    Dim rval As GoCBConf = GoCBConf.NOT_CONF

    If GoCB_Used(Service, IEDName) = True Then
      rval = GoCBConf.PARTIALLY_CONF
    End If

    ' Full configuration is only tested for blocks already found to be in use, so an empty block
    ' never reaches FULLY_CONF.
    If rval = GoCBConf.PARTIALLY_CONF Then

      If (Service.AppID > 0US) AndAlso
         (Service.ConfRev <> 0UI) AndAlso
         (Not String.IsNullOrEmpty(Service.DataSet)) AndAlso
         (Not String.IsNullOrEmpty(Service.GoID)) AndAlso
         (Not String.IsNullOrEmpty(Service.MACAddress)) Then

        rval = GoCBConf.FULLY_CONF
      End If
    End If

    Return rval
  End Function

  ''' <summary>
  ''' Checks if it all information about this GOCB is configured according to recommendation specified by IEC TR 61850-90-5
  ''' </summary>
  ''' <param name="Service"></param>
  ''' <param name="IEDName">The intended IEDName of this GCB. If name is empty or the string "TEMPLATE", then the control block is interpret to be a control template block prepared for a LN specification.</param>
  ''' <returns>Not configured if no information is stored about the RCB. Partially configured if some information is stored about the RCB. Fully configured if information is stored that at least contains all mandatory information of the RCB.</returns>
  ''' <remarks></remarks>
  Public Function CheckRejGoCBConfiguration(ByVal Service As cService, Optional ByVal IEDName As String = "") As GoCBConf
    Dim rval As GoCBConf = GoCBConf.NOT_CONF

    If GoCB_Used(Service, IEDName) = True Then
      rval = GoCBConf.PARTIALLY_CONF
    End If

    If rval = GoCBConf.PARTIALLY_CONF Then

      ' The network part is satisfied by either interface, as long as it is complete and
      ' published.
      If (IsRejGoCBNetworkFullyConf(Service)) AndAlso
         (Service.ConfRev <> 0UI) AndAlso
         (Not String.IsNullOrEmpty(Service.DataSet)) AndAlso
         (Not String.IsNullOrEmpty(Service.GoID)) Then

        rval = GoCBConf.FULLY_CONF
      End If
    End If

    Return rval
  End Function

  ''' <summary>
  ''' Checks to see if it exists a signal specifcation for a specific external reference in the MCL data
  ''' </summary>
  ''' <param name="Signal"></param>
  ''' <returns>true Information was available</returns>
  ''' <remarks></remarks>
  Public Function ExternalSignal_Used(Signal As cSignal) As Boolean
    Dim bExtSrcUsed As Boolean = False

    ' MACAddress and DataType alone do not make a signal used.
    If Signal.AppID <> 0US OrElse
       Not String.IsNullOrEmpty(Signal.GoID) OrElse
       Not String.IsNullOrEmpty(Signal.DataSet) OrElse
       Signal.ConfRev <> 0UI Then

      bExtSrcUsed = True
    End If

    Return bExtSrcUsed
  End Function

  ''' <summary>
  ''' Checks to see if it exists a signal specifcation for a specific external reference in the MCL data
  ''' </summary>
  ''' <param name="Signal"></param>
  ''' <returns>true Information is fully configured</returns>
  ''' <remarks></remarks>
  Public Function ExternalSignal_Fully_configured(ByVal Signal As cSignal) As Boolean
    Dim bExtSrcFullyConf As Boolean = False

    If ExternalSignal_Used(Signal) = False Then
      bExtSrcFullyConf = False

    Else
      ' On top of the fields that mark a signal used, full configuration also needs
      ' DataObjectIndex, a defined DataType and a MACAddress.
      If Signal.AppID <> 0US AndAlso
         Signal.ConfRev <> 0UI AndAlso
         Signal.DataObjectIndex <> 0US AndAlso
         Not String.IsNullOrEmpty(Signal.DataSet) AndAlso
         Signal.DataType <> enumGSEBaseType.Unknown AndAlso
         Not String.IsNullOrEmpty(Signal.GoID) AndAlso
         Not String.IsNullOrEmpty(Signal.MACAddress) Then

        bExtSrcFullyConf = True
      Else
        bExtSrcFullyConf = False
      End If
    End If

    Return bExtSrcFullyConf
  End Function

''' <summary>
''' Gives the same result as ExternalSignal_Fully_configured, because a non-zero AppID already
''' makes a signal used. It can be called without an instance.
''' </summary>
Public Shared Function IsExtSignalFullyConfigured(ByVal Signal As cSignal) As Boolean

  If Signal.AppID <> 0US AndAlso
     Signal.ConfRev <> 0UI AndAlso
     Signal.DataObjectIndex <> 0US AndAlso
     Not String.IsNullOrEmpty(Signal.DataSet) AndAlso
     Signal.DataType <> enumGSEBaseType.Unknown AndAlso
     Not String.IsNullOrEmpty(Signal.GoID) AndAlso
     Not String.IsNullOrEmpty(Signal.MACAddress) Then

    Return True

  End If

  Return False

End Function

  ''' <summary>
  ''' Checks if it exists information about this RCB that is valid for an IED specification
  ''' </summary>
  ''' <param name="Report"></param>
  ''' <returns>If any information is available true, else false</returns>
  ''' <remarks></remarks>
  Public Function RCB_Used(ByVal Report As cReport_Control_Block) As Boolean

    ' A block counts as used when it has a dataset name or a non-zero ConfRev.
    If Not String.IsNullOrEmpty(Report.Dataset) Or
    Report.ConfRev <> 0UI Then
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Checks if it all information about this RCB is configured according to IED Capability description page 49 in IEC 61850-6 Edition 1 TR2
  ''' </summary>
  ''' <param name="Report"></param>
  ''' <returns>Not configured if no information is stored about the RCB. Partially configured if some information is stored about the RCB. Fully configured if information is stored that at least contains all mandatory information of the RCB.</returns>
  ''' <remarks></remarks>
  Public Function RCB_Fully_configured(ByVal Report As cReport_Control_Block) As Boolean

    If RCB_Used(Report) = False Then
      Return False
    ElseIf Report.ConfRev <> 0UI AndAlso Not String.IsNullOrEmpty(Report.Dataset) Then
      Return True
    Else
      Return False
    End If


  End Function

  ''' <summary>
  ''' Checks to see if it exists a configuration for a specifc confdo specifcation in the MCL data
  ''' </summary>
  ''' <param name="DA"></param>
  ''' <returns>true Information was available</returns>
  ''' <remarks></remarks>
  Public Function ConfDA_Used(ByVal DA As cConf_DA) As Boolean
    If DA.Is_configurable Then
      Return True
    Else
      Return False
    End If
  End Function

#End Region

#Region "Private functions"


  Private Function DecodeIPAddressAsUInt32(ByVal Address As String) As UInt32
    ' decode an ip address as an uint
    ' address on the format X.X.X.X, e.g. 127.0.0.1
    Dim temp() As String
    Dim ret As UInt32

    If Not String.IsNullOrEmpty(Address) Then


      temp = Address.Split(CChar("."))

      ' the parts are shifted as 64 bit values and stored as a 32 bit unsigned integer,
      ' store the ip address in the top byte
      ret = CUInt(CLng(temp(0)) << 24)
      ret = CUInt(ret + (CLng(temp(1)) << 16))

      ' byte 2
      ret = CUInt(ret + (CLng(temp(2)) << 8))


      ' store in the bottom byte
      ret = CUInt(ret + CDbl(temp(3)))
    Else
      ret = 0UI
    End If
    Return ret
  End Function

  Private Sub Filter_IEDDetails(ByVal Input As cMCLData, ByRef Output As cMCLData)
    Output.IEDDetails = DirectCast(Input.IEDDetails.Clone(), cIEDDetails)
  End Sub

  Private Sub Filter_Ethernet(ByVal Input As cMCLData, ByRef Output As cMCLData)
    Output.CommunicationsConfig = DirectCast(Input.CommunicationsConfig.Clone(), cCommsConfig)
  End Sub


  Private Sub Filter_SNTP(ByVal Input As cMCLData, ByRef Output As cMCLData)
    Dim SNTPindex As Integer = 0

    ' if a SNTP server is not used it shall not be specified as it is not needed, then skipped
    Output.SNTPConfig = DirectCast(Input.SNTPConfig.Clone(), cSNTPConfig)

    ' Starts from an empty server list, so only used servers end up in the copy and their
    ' indices stay contiguous. If no server is used, the list is zero-length.
    ReDim Preserve Output.SNTPConfig.SNTPServers(-1)

    For Each SNTPServer As cSNTPServer In Input.SNTPConfig.SNTPServers
      With Output.SNTPConfig

        If SNTPServerUsed(SNTPServer) Then

          ReDim Preserve .SNTPServers(SNTPindex)
          .SNTPServers(SNTPindex) = New cSNTPServer()

          .SNTPServers(SNTPindex) = DirectCast(SNTPServer.Clone(), cSNTPServer)

          SNTPindex += 1

        End If

      End With
    Next


  End Sub

  Private Sub Filter_Publishing(ByVal Input As cMCLData, ByRef Output As cMCLData)
    Dim GOOSE_index As Integer = 0
    With Output
      For Each Service As cService In Input.Publishing.Services
        With .Publishing


          ' The input's IED name is passed so that a GoID still at its generated default does
          ' not on its own keep a block.
          If GoCB_Used(Service, Input.IEDDetails.IEDName) Then
            ReDim Preserve .Services(GOOSE_index)
            .Services(GOOSE_index) = New cService()
            .Services(GOOSE_index) = DirectCast(Service.Clone(), cService)
            GOOSE_index += 1
          End If

        End With
      Next
    End With
  End Sub

  Private Sub Filter_ExternalBinding(ByVal Input As cMCLData, ByRef Output As cMCLData)
    Dim index As Integer = 0

    With Output
      For Each External_source As cSignal In Input.ExternalBinding.Mapped_signals
        With .ExternalBinding

          ' A signal is exported only when it is used and its DataType is defined.
          If ExternalSignal_Used(External_source) AndAlso External_source.DataType <> enumGSEBaseType.Unknown Then

            ReDim Preserve .Mapped_signals(index)
            .Mapped_signals(index) = New cSignal()
            .Mapped_signals(index) = DirectCast(External_source.Clone(), cSignal)

            ' The copy never holds an empty SrcLDInst, only Nothing or a non-empty value.
            If String.IsNullOrEmpty(External_source.SrcLDInst) Then
              .Mapped_signals(index).SrcLDInst = Nothing
            Else
              .Mapped_signals(index).SrcLDInst = External_source.SrcLDInst
            End If
            index += 1
          End If
        End With
      Next
    End With
  End Sub

  Private Sub Filter_Dataset_definitions(ByVal Input As cMCLData, ByRef Output As cMCLData)
    Output.Dataset = DirectCast(Input.Dataset.Clone(), cDatasets)
  End Sub

  Private Sub Filter_RCB_Configurations(ByVal Input As cMCLData, ByRef Output As cMCLData)
    Dim index As Integer = 0

    For Each Report_Control_Block As cReport_Control_Block In Input.ReportControlBlock.Definitions
      With Output.ReportControlBlock

        If RCB_Used(Report_Control_Block) Then

          ReDim Preserve .Definitions(index)
          .Definitions(index) = New cReport_Control_Block()
          .Definitions(index) = DirectCast(Report_Control_Block.Clone(), cReport_Control_Block)

          index += 1
        End If
      End With
    Next
    ' The configurable flag is copied even when no report control block passes the filter.
    Output.ReportControlBlock.Are_configurable = Input.ReportControlBlock.Are_configurable
  End Sub

  Private Sub Filter_Control_objects(ByVal Input As cMCLData, ByRef Output As cMCLData)
    Dim index As Integer = 0

    For Each Control_object As cControl_object In Input.Control_objects.Definitions

      ' Read-only control objects are left out of the export.
      If Control_object.ReadOnly = False Then
        ReDim Preserve Output.Control_objects.Definitions(index)
        Output.Control_objects.Definitions(index) = New cControl_object()
        Output.Control_objects.Definitions(index) = DirectCast(Control_object.Clone(), cControl_object)
        index += 1
      End If

    Next

  End Sub

  Private Sub Filter_Conf_DA(ByVal Input As cMCLData, ByRef Output As cMCLData)
    With Output.Configurable_DA

      ' Entries with Datatype 0 are dropped. Unlike the other filters, this always replaces
      ' Output's array, so it becomes zero-length when nothing passes. The element objects are
      ' shared with Input.
      .Definitions = DirectCast((From x In Input.Configurable_DA.Definitions
                                 Where x.Datatype <> 0
                                 Select x).ToArray().Clone(), cConf_DA())

    End With
  End Sub

  Private Sub Filter_Measurements(ByVal Input As cMCLData, ByRef Output As cMCLData)
    Dim index As Integer = 0

    For Each MeasObject As cMeas_object In Input.Measurements.Definitions

      ' A measurement is exported when any one of its four settings is marked used.
      If MeasObject.Deadband.Used Or MeasObject.Multiplier.Used Or MeasObject.Range_max.Used Or MeasObject.Range_min.Used Then
        ReDim Preserve Output.Measurements.Definitions(index)
        Output.Measurements.Definitions(index) = New cMeas_object()
        Output.Measurements.Definitions(index) = DirectCast(MeasObject.Clone(), cMeas_object)
        index += 1
      End If

    Next
  End Sub


#End Region

End Class

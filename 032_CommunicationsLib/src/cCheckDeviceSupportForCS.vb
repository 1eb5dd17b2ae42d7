' Asks a device whether it supports cyber security and reports the answer through IsCSSupported.
' The transport is whichever one the instance was built with. ExecuteAsync chooses the protocol:
' Courier reads a fixed menu cell and IEC103 asks for the software version, and each completes in
' its own callback. Every path ends in CommandFinished, so callers should read IsCSSupported only
' after the command has finished.
Imports System.Math
Imports System.Collections.Specialized.StringDictionary
Imports c32cs_net_wrapper

Public Class cCheckDeviceSupportForCS
    Inherits cAsyncCommand

    ''' <summary>
    ''' Menu cell read by the Courier path; only whether the read succeeds is used, its content is
    ''' never examined.
    ''' </summary>
    Private Const CyberSecurityFeatureMenuCell As Integer = 223

    Private m_IEDAddress As String = String.Empty
    Private m_CourierInstance As cCourierInstance = Nothing
    Private m_IEC103Instance As cCS103 = Nothing
    Private m_IsCSSupported As Boolean = False

    ''' <summary>
    ''' Each constructor fills one transport field and leaves the other Nothing, which is how
    ''' ExecuteAsync later selects the protocol.
    ''' </summary>
    Public Sub New(ByVal CourierInstance As cCourierInstance, ByVal IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_CourierInstance = CourierInstance
    End Sub

    Public Sub New(ByVal IEC103Instance As cCS103, ByVal IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_IEC103Instance = IEC103Instance
    End Sub

    Public Overrides Sub ExecuteAsync()

        ' Courier is tested first; with neither instance set the command finishes at once with
        ' failure and no support.
        If Not m_CourierInstance Is Nothing Then
            Check_CS_Support_Courier()
            Exit Sub
        End If
        If Not m_IEC103Instance Is Nothing Then
            Check_CS_Support_IEC103()
            Exit Sub
        End If
        m_IsCSSupported = False
        Me.CommandFinished(False)

    End Sub

    Public ReadOnly Property IsCSSupported As Boolean
        Get
            Return m_IsCSSupported
        End Get
    End Property

    '/ COURIER
    Private Sub Check_CS_Support_Courier()

        Dim CSSupportCourier As New c32cs_std_read_cell("CyberSecurityFeatureMenuCellRead", CByte(m_IEDAddress), CyberSecurityFeatureMenuCell)

        AddHandler CSSupportCourier.Response, AddressOf Courier_OperationCallBack

        m_CourierInstance.Courier.Add_request(CSSupportCourier)

    End Sub

    Private Sub Courier_OperationCallBack(Owner As Object, pData As c32cs_data, Result As Boolean)

        ' Reset first so that any outcome other than a successful read answered with LAYER_OK
        ' reports no support.
        m_IsCSSupported = False

        If pData.c32cs_response_code = C32status.LAYER_CANCEL_OPERATION Then
            m_IsAborted = True
        End If

        If Result And (pData.c32cs_response_code = C32status.LAYER_OK) Then
            m_IsCSSupported = True
        End If

        CommandFinished(Result)

    End Sub

    '/ IEC103
    Private Sub Check_CS_Support_IEC103()

        Dim myDelegate As New cCS103.dGetSoftwareVersion_delegate(AddressOf Check_CS_Support_IEC103_result)

        'Ask device SW version, if >= 660 allow CS
        m_IEC103Instance.GetSoftwareVersion(m_IEDAddress, myDelegate)

    End Sub

    Private Sub Check_CS_Support_IEC103_result(ByVal Result As cCS103.eResult, ByVal SoftwareVersion As String)

        If Result = cCS103.eResult.Success Then

            Dim SWnum As Integer
            ' Trimming lets "660 " parse as 660 and qualify, while "659" gives False and a
            ' non-integer reply such as "6.60" fails TryParse and also gives False.
            If Integer.TryParse(SoftwareVersion.Trim, SWnum) Then                       'Test (Just in case someone is silly enough to actually try Parse a 103 database!)
                m_IsCSSupported = False
                If SWnum >= 660 Then
                    m_IsCSSupported = True
                End If
            Else
                m_IsCSSupported = False
            End If

        ElseIf Result = cCS103.eResult.Failure_timeout Then
            m_Err = My.Resources.ERROR_NO_RESPONSE

        ElseIf Result = cCS103.eResult.Failure_initialisation Then
            m_Err = My.Resources.ERROR_FAILED_COMMS_INITIALISATION

        ElseIf Result = cCS103.eResult.Operation_aborted Then
            m_Err = My.Resources.OperationAborted
            m_IsAborted = True

        Else
            m_IsCSSupported = False
        End If
        CommandFinished(Result = cCS103.eResult.Success)

    End Sub

End Class

''' <summary>
''' Resolves a device address for one product type, taking a default from the application settings
''' when that type's default is switched on, or else asking the user in a dialog. Execute must run
''' before AddressValid and IEDAddress are read; until then they are False and empty.
''' </summary>
Public Class cGetDeviceAddress
    Inherits cCommand

    Private m_IED_Type As cCommsCommand.PRODUCT_TYPE = cCommsCommand.PRODUCT_TYPE.Unknown
    Private m_AddressValid As Boolean
    Private m_IEDAddress As String = String.Empty

    Public Sub New(Product_type As cCommsCommand.PRODUCT_TYPE)
        MyBase.New()
        m_IED_Type = Product_type
    End Sub

    Public Overrides Sub Execute()
        ' Cleared first so that running Execute again does not keep an earlier success.
        m_AddressValid = False
        If (m_IED_Type = cCommsCommand.PRODUCT_TYPE.Px40) AndAlso (My.Settings.UseDefaultAddress_Courier) Then
            m_IEDAddress = My.Settings.DefaultAddress_Courier.ToString
            m_AddressValid = True
        ElseIf (m_IED_Type = cCommsCommand.PRODUCT_TYPE.Px30) AndAlso (My.Settings.Options_UseDefaultAddress_103) Then
            m_IEDAddress = My.Settings.Options_DefaultAddress_103.ToString
            m_AddressValid = True
        ElseIf (m_IED_Type = cCommsCommand.PRODUCT_TYPE.Mx70) AndAlso (My.Settings.Options_UseDefaultAddress_FTP) Then
            m_IEDAddress = My.Settings.Options_DefaultAddress_FTP
            ' The FTP default is already a string, so an empty or missing one counts as no default
            ' and falls through to the dialog.
            m_AddressValid = Not String.IsNullOrEmpty(m_IEDAddress)
        End If
        If m_AddressValid = False Then
            Ask_for_address()
        End If
    End Sub

    Public ReadOnly Property AddressValid As Boolean
        Get
            Return m_AddressValid
        End Get
    End Property

    Public ReadOnly Property IEDAddress As String
        Get
            Return m_IEDAddress
        End Get
    End Property

    Private Sub Ask_for_address()
        Dim frmAddr As frmAddress = New frmAddress(m_IED_Type)
        ' If the user cancels, AddressValid stays False and IEDAddress keeps whatever value it
        ' held before.
        If (frmAddr.ShowDialog() = DialogResult.OK) Then
            m_IEDAddress = frmAddr.DeviceAddress
            m_AddressValid = True
        End If
        frmAddr.Close()
        frmAddr.Dispose()
    End Sub

End Class

' Options form that edits serial settings for a Courier link and a 103 link plus a default FTP
' address, and stores them in the application settings. PopulateTabPages fills the lists, binds
' the Courier controls to a quick-set manager, lists the Courier quick sets and restores saved
' values, and UpdateApplicationSettings writes the controls back. Choosing a quick set runs
' Courier_QuickSet_Changed, which records the chosen source in two fields and reloads the controls
' from the application settings or a registry key. The shared Read_Comms_cfg functions give other
' code the stored configuration without opening the form, trying local-machine registry keys
' before current-user keys and falling back to the application settings.
Imports Microsoft.Win32


Public Class frmOptionsTab
    ''' <summary>
    ''' Get_application_reg_key_name picks the Studio name only when that package's key exists under
    ''' LocalMachine; otherwise the plain name is used in every registry path.
    ''' </summary>
    Private Const PACKAGE_NAME_S1 As String = "FennoZa S1"
    Private Const PACKAGE_NAME_STUDIO As String = "FennoZa S1 Studio"

    ''' <summary>
    ''' Values stored in ConfigGroupType_Courier; any other value makes Read_Comms_cfg_Courier and
    ''' RestoreUserValues_Courier throw NotImplementedException.
    ''' </summary>
    Private Const APP As Integer = 0
    Private Const PRE_CONFIGURED As Integer = 1
    Private Const S1_ACTIVE As Integer = 2

    ''' <summary>
    ''' WithEvents lets Courier_QuickSet_Changed handle QuickSet_Changed; the manager is only
    ''' created in PopulateTabPages, so no quick-set events are handled before that call.
    ''' </summary>
    Private WithEvents m_QuickSetManager As cQuickSetManager

    ''' <summary>
    ''' Current Courier source and pre-configured set name; Save_settings_Courier persists both. The
    ''' name changes only when a pre-configured set is chosen or restored, so it can keep an old
    ''' name while the type is APP or S1_ACTIVE.
    ''' </summary>
    Private m_Courier_ConfigGroupType As Integer
    Private m_Courier_ConfigurationBase As String = String.Empty



    ''' <summary>
    ''' Order matters: lists are filled before values are restored into them, the manager exists
    ''' before quick sets are added, and the quick sets are listed before RestoreUserValues_Courier
    ''' sets cmbTransactionDefaults.Text to one of them.
    ''' </summary>
    Public Sub PopulateTabPages()


        ' Ports are those present now; a saved 103 port that is missing will not be found when
        ' restored, and Save_settings_103 then keeps the old saved port.
        Me.cmbPorts.Items.AddRange(IO.Ports.SerialPort.GetPortNames)
        Me.cmbPorts103.Items.AddRange(IO.Ports.SerialPort.GetPortNames)

        Me.cmbBaudRate.Items.AddRange(New String() {"1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        'baudrate for 103 have different enum values. Hardcoding those should not be a problem as hardware and dll used for both s1's are the same.
        Dim BaudRates() As String = [Enum].GetNames(GetType(TeldiagKlassen.P30MCLKlass.BaudrateEnum))
        For Each rate As String In BaudRates
            ' TrimStart removes any run of leading B, R and underscore characters, so an enum name
            ' of the form BR_9600 would be listed as 9600.
            Me.cmbBaudRate103.Items.Add(rate.TrimStart("B"c, "R"c, "_"c))
        Next

        ' 11 Bit means even parity and 10 Bit means no parity when settings are read and when
        ' controls are filled.
        Me.cmbFrameType.Items.AddRange(New String() {"10 Bit", "11 Bit"})

        ' The enum names are listed so Save_settings_103 can turn the selected text back into a
        ' Parity value with Enum.Parse.
        Me.cmbParity103.Items.AddRange([Enum].GetNames(GetType(IO.Ports.Parity)))

        'populate the settings from the previous frmOptionsTab Dialog box
        Me.m_QuickSetManager = New cQuickSetManager(Me.cmbTransactionDefaults)

        ' Only the Courier controls are bound to the quick-set manager; the 103 and FTP controls
        ' are not.
        Me.m_QuickSetManager.BindControl(Me.cmbPorts)
        Me.m_QuickSetManager.BindControl(Me.cmbBaudRate)
        Me.m_QuickSetManager.BindControl(Me.cmbFrameType)

        Me.m_QuickSetManager.BindControl(Me.numBusyHoldOffTime)
        Me.m_QuickSetManager.BindControl(Me.numBusyCount)
        Me.m_QuickSetManager.BindControl(Me.numResetResponseTime)
        Me.m_QuickSetManager.BindControl(Me.numResponseTime)
        Me.m_QuickSetManager.BindControl(Me.numTryCount)
        Me.m_QuickSetManager.BindControl(Me.numTransmitDelayTime)
        Me.m_QuickSetManager.BindControl(Me.numGlobalTransmitTime)

        ' Adds the application entry, then the external entry, then one entry per registry subkey.
        Me.Refresh_Courier_QuickSet()

        Me.RestoreUserValues_Courier()
        Me.RestoreUserValues_103()
        Me.RestoreUserValues_FTP()

    End Sub

    ''' <summary>
    ''' Each save routine calls My.Settings.Save itself, so the settings are written three times in
    ''' one call.
    ''' </summary>
    Public Sub UpdateApplicationSettings()

        Me.Save_settings_Courier()

        Me.Save_settings_103()

        Me.Save_settings_FTP()
    End Sub

    ''' <summary>
    ''' One Courier link configuration; times are in milliseconds and counts are plain numbers. Both
    ''' extract functions always set 8 data bits and one stop bit.
    ''' </summary>
    Public Class cCommsCfg_Courier
        Public BusyHoldOffTime As UInteger
        Public BusyCount As UInteger
        Public ResetResponseTime As UInteger
        Public ResponseTime As UInteger
        Public TryCount As UInteger
        Public TransmitDelayTime As UInteger
        Public GlobalTransmitTime As UInteger

        'Serial Options
        Public Port As String
        Public BaudRate As Integer
        Public DataBits As UInt16
        Public Parity As IO.Ports.Parity
        Public StopBits As IO.Ports.StopBits
    End Class

    ''' <summary>
    ''' Always returns a configuration: if the registry key for the stored group type cannot be
    ''' opened, the application settings are used instead.
    ''' </summary>
    Public Shared Function Read_Comms_cfg_Courier() As cCommsCfg_Courier

        Dim Comms_Cfg As New cCommsCfg_Courier

        Dim OK As Boolean = False
        Select Case My.Settings.ConfigGroupType_Courier

            Case APP
                Comms_Cfg = Extract_Courier_settings_from_Application()
                OK = True

            Case PRE_CONFIGURED

                ' ConfigurationBase_Courier names a subkey under the setups key; LocalMachine is
                ' tried first, read-only.
                Dim rKey As RegistryKey = Registry.LocalMachine.OpenSubKey(CourierPreCfgsRegLocation & "\" & My.Settings.ConfigurationBase_Courier, False)

                If rKey IsNot Nothing Then

                    Comms_Cfg = Extract_Courier_settings_from_Registry(rKey)
                    rKey.Close()
                    OK = True

                End If

                If Not OK Then

                    ' Only reached when the LocalMachine key is missing, so a LocalMachine set
                    ' hides a CurrentUser set of the same name.
                    rKey = Registry.CurrentUser.OpenSubKey(CourierPreCfgsRegLocation & "\" & My.Settings.ConfigurationBase_Courier, False)

                    If rKey IsNot Nothing Then

                        Comms_Cfg = Extract_Courier_settings_from_Registry(rKey)
                        rKey.Close()
                        OK = True

                    End If

                End If

            Case S1_ACTIVE

                ' The active external configuration is read only from CurrentUser, with values
                ' stored directly on the key rather than in a subkey.
                Dim rKey As RegistryKey = Registry.CurrentUser.OpenSubKey(CourierS1ActiveCfgRegLocation)

                If rKey IsNot Nothing Then

                    Comms_Cfg = Extract_Courier_settings_from_Registry(rKey)
                    rKey.Close()
                    OK = True

                End If

            Case Else
                Throw New NotImplementedException("frmOptionsTab, ReadValuesForCOMPortConfiguration, " & My.Settings.ConfigGroupType_Courier.ToString)

        End Select

        ' Covers a missing registry key for either PRE_CONFIGURED or S1_ACTIVE.
        If Not OK Then
            Comms_Cfg = Extract_Courier_settings_from_Application()
        End If

        Return Comms_Cfg

    End Function

    ''' <summary>
    ''' Shows the saved source in cmbTransactionDefaults. For a pre-configured set whose key no
    ''' longer exists, the application entry is shown, but this method leaves the group type field
    ''' as PRE_CONFIGURED.
    ''' </summary>
    Private Sub RestoreUserValues_Courier()

        Me.m_Courier_ConfigGroupType = My.Settings.ConfigGroupType_Courier

        Select Case Me.m_Courier_ConfigGroupType

            Case APP
                Me.cmbTransactionDefaults.Text = My.Resources.VALUE_APPLICATION_SETTINGS

            Case PRE_CONFIGURED

                Me.m_Courier_ConfigurationBase = My.Settings.ConfigurationBase_Courier

                If CourierRegistryDataExists(Me.m_Courier_ConfigurationBase) Then
                    Me.cmbTransactionDefaults.Text = Me.m_Courier_ConfigurationBase
                Else
                    Me.cmbTransactionDefaults.Text = My.Resources.VALUE_APPLICATION_SETTINGS
                End If


            Case S1_ACTIVE
                Me.cmbTransactionDefaults.Text = My.Resources.VALUE_EXTERNAL_SETTINGS

            Case Else
                Throw New NotImplementedException("frmOptionsTab, RestoreUserValues, " & Me.m_Courier_ConfigGroupType.ToString)
        End Select

        Me.chkUseDefaultAddress_Serial.Checked = My.Settings.UseDefaultAddress_Courier
        ' NumericUpDown.Value throws ArgumentOutOfRangeException if the saved address lies outside
        ' the control's minimum and maximum.
        Me.numDefaultAddress_Serial.Value = My.Settings.DefaultAddress_Courier

    End Sub

    ''' <summary>
    ''' Key holding one subkey per named pre-configured Courier set; its path depends on which
    ''' package key Get_application_reg_key_name finds.
    ''' </summary>
    Private Shared ReadOnly Property CourierPreCfgsRegLocation As String
        Get
            Dim appName As String = Get_application_reg_key_name()
            Return "Software\Zallanex Electric" & "\" & appName & "\ComFacil\Comms\Setups"
        End Get
    End Property


    ''' <summary>
    ''' Parent of the setups key; the active external Courier values sit directly on this key.
    ''' </summary>
    Private Shared ReadOnly Property CourierS1ActiveCfgRegLocation As String
        Get
            Dim appName As String = Get_application_reg_key_name()
            Return "Software\Zallanex Electric" & "\" & appName & "\ComFacil\Comms"
        End Get
    End Property

    ''' <summary>
    ''' True when the named set exists under LocalMachine or CurrentUser; each key opened here is
    ''' closed at once.
    ''' </summary>
    Private Shared Function CourierRegistryDataExists(ByVal Name As String) As Boolean

        Dim appname As String = Get_application_reg_key_name()

        Dim RegBase As String = CourierPreCfgsRegLocation & "\" & Name
        Dim rKey As RegistryKey = Registry.LocalMachine.OpenSubKey(RegBase, False)

        If rKey IsNot Nothing Then

            rKey.Close()
            Return True

        Else

            rKey = Registry.CurrentUser.OpenSubKey(RegBase, False)

            If rKey IsNot Nothing Then

                rKey.Close()
                Return True

            End If

        End If

        Return False

    End Function

    Private Shared Function Get_application_reg_key_name() As String

        ' Only LocalMachine is checked for the package key.
        Dim regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\" & "Zallanex Electric" & "\" & PACKAGE_NAME_STUDIO, False)
        If regkey IsNot Nothing Then
            regkey.Close()
            Return PACKAGE_NAME_STUDIO
        Else
            Return PACKAGE_NAME_S1
        End If

    End Function


    Private Sub RestoreUserValues_103()

        Me.cmbPorts103.SelectedItem = My.Settings.Options_ComPort_103
        Me.cmbBaudRate103.SelectedItem = My.Settings.Options_BaudRate_103
        ' ToString gives the enum name, which matches the names listed in cmbParity103.
        Me.cmbParity103.SelectedItem = My.Settings.Options_Parity_103.ToString
        Me.numTimeout103.Value = My.Settings.Options_Timeout_103
        Me.chkUseDefaultAddress_103.Checked = My.Settings.Options_UseDefaultAddress_103
        Me.numDefaultAddress_103.Value = My.Settings.Options_DefaultAddress_103

    End Sub


    Public Class cCommsCfg_IEC103
        Public Port As String
        Public BaudRate As Long
        Public Parity As IO.Ports.Parity
        Public Timeout As Long
        Public c_addr As Integer
    End Class

    ''' <summary>
    ''' Read straight from the application settings; unlike the Courier path there is no registry
    ''' source or fallback.
    ''' </summary>
    Public Shared Function Read_Comms_cfg_IEC103() As cCommsCfg_IEC103

        Dim Comms_Cfg As New cCommsCfg_IEC103

        With Comms_Cfg

            .Port = My.Settings.Options_ComPort_103
            .BaudRate = My.Settings.Options_BaudRate_103
            .Parity = My.Settings.Options_Parity_103
            .Timeout = My.Settings.Options_Timeout_103
            .c_addr = My.Settings.Options_DefaultAddress_103

        End With

        Return Comms_Cfg

    End Function

    Private Sub RestoreUserValues_FTP()

        Me.chkUseDefaultFTPAddr.Checked = My.Settings.Options_UseDefaultAddress_FTP
        Me.ipcFTPAddr.Text = My.Settings.Options_DefaultAddress_FTP


    End Sub
    ''' <summary>
    ''' Closes the key it is given, so callers pass a freshly opened key and must not use it
    ''' afterwards. A Nothing key adds nothing; a name present under both hives is passed to
    ''' AddQuickSet once per hive.
    ''' </summary>
    Private Sub Add_to_Courier_QuickSet_ComboBox(ByVal rKey As RegistryKey)
        If rKey IsNot Nothing Then

            Dim SubKeyNames As String() = rKey.GetSubKeyNames

            For Each KeyName As String In SubKeyNames
                Me.m_QuickSetManager.AddQuickSet(KeyName, False)
            Next
            rKey.Close()
        End If
    End Sub

    Private Sub Refresh_Courier_QuickSet()

        ' Only the application entry is added with True.
        Me.m_QuickSetManager.AddQuickSet(My.Resources.VALUE_APPLICATION_SETTINGS, True)

        Me.m_QuickSetManager.AddQuickSet(My.Resources.VALUE_EXTERNAL_SETTINGS, False)

        Me.Add_to_Courier_QuickSet_ComboBox(Registry.LocalMachine.OpenSubKey(CourierPreCfgsRegLocation, False))

        Me.Add_to_Courier_QuickSet_ComboBox(Registry.CurrentUser.OpenSubKey(CourierPreCfgsRegLocation, False))

    End Sub
    ''' <summary>
    ''' Maps the chosen quick-set name to a source: the external entry, the application entry, or
    ''' otherwise a registry subkey of that name. Whenever the controls could not be loaded, the
    ''' selection falls back to the application entry.
    ''' </summary>
    Private Sub Courier_QuickSet_Changed(ByVal QuickSetName As String, ByVal ValueChange As Boolean) Handles m_QuickSetManager.QuickSet_Changed

        Dim OK As Boolean = False

        Select Case QuickSetName


            ' These cases compare against resource strings, so a registry subkey with the same
            ' name as either resource is treated as that resource entry.
            Case My.Resources.VALUE_EXTERNAL_SETTINGS

                ' The group type is set before the key is checked, so it stays S1_ACTIVE even when
                ' the key is missing and the selection falls back.
                Me.m_Courier_ConfigGroupType = S1_ACTIVE

                Dim rKey As RegistryKey = Registry.CurrentUser.OpenSubKey(CourierS1ActiveCfgRegLocation)

                If rKey IsNot Nothing Then
                    OK = Me.UpdateCommsControls(rKey)
                    rKey.Close()
                End If

            Case My.Resources.VALUE_APPLICATION_SETTINGS

                Me.m_Courier_ConfigGroupType = APP

                ' When ValueChange is True the controls are left as they are and OK stays False,
                ' so the text is set again to the application entry below.
                If Not ValueChange Then
                    OK = Me.UpdateCommsControls()
                End If

            Case Else

                ' Both fields are set before the key lookup, so they keep this name even when no
                ' key is found.
                Me.m_Courier_ConfigurationBase = QuickSetName
                Me.m_Courier_ConfigGroupType = PRE_CONFIGURED

                Dim rKey As RegistryKey = Registry.LocalMachine.OpenSubKey(CourierPreCfgsRegLocation & "\" & QuickSetName, False)

                If rKey IsNot Nothing Then
                    OK = Me.UpdateCommsControls(rKey)
                    rKey.Close()
                End If

                If Not OK Then

                    ' CurrentUser is tried only when no LocalMachine key was loaded.
                    rKey = Registry.CurrentUser.OpenSubKey(CourierPreCfgsRegLocation & "\" & QuickSetName, False)

                    If rKey IsNot Nothing Then
                        OK = Me.UpdateCommsControls(rKey)
                        rKey.Close()
                    End If

                End If


        End Select


        If Not OK Then
            Me.cmbTransactionDefaults.Text = My.Resources.VALUE_APPLICATION_SETTINGS
        End If

    End Sub


    ''' <summary>
    ''' Missing values take the defaults given to GetValue. CUInt throws on text that is not a
    ''' number or on negative values. Only a stored parity of 1 gives even parity; for example 2
    ''' gives none.
    ''' </summary>
    Private Shared Function Extract_Courier_settings_from_Registry(ByVal rKey As RegistryKey) As cCommsCfg_Courier

        Dim Setup As New cCommsCfg_Courier

        Setup.BusyHoldOffTime = CUInt(rKey.GetValue("BusyHoldoff", 0))    'msec
        Setup.BusyCount = CUInt(rKey.GetValue("BusyCount", 0))                'counts
        Setup.ResetResponseTime = CUInt(rKey.GetValue("ResetResponse", 0))      'msec
        Setup.ResponseTime = CUInt(rKey.GetValue("Response", 0))           'msec
        Setup.TryCount = CUInt(rKey.GetValue("TryCount", 0))             'counts
        Setup.TransmitDelayTime = CUInt(rKey.GetValue("TransmitDelay", 0))   'msec
        Setup.GlobalTransmitTime = CUInt(rKey.GetValue("GlobalTransmit", 0))  'msec


        'Serial port options
        Setup.Port = rKey.GetValue("ComPort", "COM1")
        Setup.BaudRate = CUInt(rKey.GetValue("BaudRate", "19200"))

        Setup.DataBits = 8
        ' 1 converts to StopBits.One.
        Setup.StopBits = 1
        Setup.Parity = IO.Ports.Parity.None
        Dim intValue As Integer = rKey.GetValue("Parity", 0)

        If intValue = 1 Then
            Setup.Parity = IO.Ports.Parity.Even
        End If


        Return Setup

    End Function


    ''' <summary>
    ''' Frame_Courier must equal 11 Bit exactly to give even parity; any other text, including
    ''' empty, gives none.
    ''' </summary>
    Private Shared Function Extract_Courier_settings_from_Application() As cCommsCfg_Courier

        Dim Setup As New cCommsCfg_Courier

        Setup.BusyHoldOffTime = My.Settings.BusyHoldOff_Courier    'msec
        Setup.BusyCount = My.Settings.BusyCount_Courier                  'counts
        Setup.ResetResponseTime = My.Settings.ResetResponse_Courier     'msec
        Setup.ResponseTime = My.Settings.Response_Courier  'msec
        Setup.TryCount = My.Settings.TryCount_Courier                'counts
        Setup.TransmitDelayTime = My.Settings.TransmitDelay_Courier   'msec
        Setup.GlobalTransmitTime = My.Settings.GlobalTransmit_Courier  'msec

        'Serial port options
        Setup.Port = My.Settings.ComPort_Courier
        Setup.BaudRate = My.Settings.BaudRate_Courier

        Setup.DataBits = 8
        Setup.StopBits = 1
        Setup.Parity = IO.Ports.Parity.None

        If My.Settings.Frame_Courier = "11 Bit" Then
            Setup.Parity = IO.Ports.Parity.Even
        End If

        Return Setup

    End Function

    ''' <summary>
    ''' Writes the Courier controls and the chosen source. The port is saved only when a list item
    ''' is selected, but baud rate and frame type are saved from their text even when typed.
    ''' </summary>
    Private Sub Save_settings_Courier()

        My.Settings.UseDefaultAddress_Courier = Me.chkUseDefaultAddress_Serial.Checked
        ' The designer limits this to 1 to 254. The 103 address allows 1 to 255.
        My.Settings.DefaultAddress_Courier = Me.numDefaultAddress_Serial.Value

        My.Settings.ConfigurationBase_Courier = Me.m_Courier_ConfigurationBase
        My.Settings.ConfigGroupType_Courier = Me.m_Courier_ConfigGroupType

        My.Settings.BusyHoldOff_Courier = Me.numBusyHoldOffTime.Value
        My.Settings.BusyCount_Courier = Me.numBusyCount.Value
        My.Settings.ResetResponse_Courier = Me.numResetResponseTime.Value
        My.Settings.Response_Courier = Me.numResponseTime.Value
        My.Settings.TryCount_Courier = Me.numTryCount.Value
        My.Settings.TransmitDelay_Courier = Me.numTransmitDelayTime.Value
        My.Settings.GlobalTransmit_Courier = Me.numGlobalTransmitTime.Value
        If Me.cmbPorts.SelectedItem IsNot Nothing Then My.Settings.ComPort_Courier = Me.cmbPorts.Text
        My.Settings.BaudRate_Courier = Me.cmbBaudRate.Text
        My.Settings.Frame_Courier = Me.cmbFrameType.Text

        My.Settings.Save()

    End Sub


    ''' <summary>
    ''' The FTP address is saved as the control's text without checking.
    ''' </summary>
    Private Sub Save_settings_FTP()

        My.Settings.Options_UseDefaultAddress_FTP = Me.chkUseDefaultFTPAddr.Checked
        My.Settings.Options_DefaultAddress_FTP = Me.ipcFTPAddr.Text

        My.Settings.Save()

    End Sub


    ''' <summary>
    ''' If no parity is selected, Enum.Parse receives Nothing and throws ArgumentNullException.
    ''' </summary>
    Private Sub Save_settings_103()

        If Me.cmbPorts103.SelectedItem IsNot Nothing Then My.Settings.Options_ComPort_103 = Me.cmbPorts103.SelectedItem
        My.Settings.Options_BaudRate_103 = Me.cmbBaudRate103.SelectedItem
        My.Settings.Options_Parity_103 = CType([Enum].Parse(GetType(System.IO.Ports.Parity), Me.cmbParity103.SelectedItem), System.IO.Ports.Parity)
        My.Settings.Options_Timeout_103 = Me.numTimeout103.Value
        My.Settings.Options_UseDefaultAddress_103 = Me.chkUseDefaultAddress_103.Checked
        My.Settings.Options_DefaultAddress_103 = Me.numDefaultAddress_103.Value

        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' The address editor is enabled only while the matching checkbox is set; the other two
    ''' handlers follow the same rule.
    ''' </summary>
    Private Sub chkUseDefaultAddress_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseDefaultAddress_Serial.CheckedChanged
        Me.numDefaultAddress_Serial.Enabled = Me.chkUseDefaultAddress_Serial.Checked
    End Sub


    Private Sub chkUseDefaultFTPAddr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseDefaultFTPAddr.CheckedChanged
        Me.ipcFTPAddr.Enabled = Me.chkUseDefaultFTPAddr.Checked
    End Sub


    Private Sub chkUseDefaultAddress_103_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseDefaultAddress_103.CheckedChanged
        Me.numDefaultAddress_103.Enabled = Me.chkUseDefaultAddress_103.Checked
    End Sub

    ''' <summary>
    ''' Loads the controls from the application settings; always returns True.
    ''' </summary>
    Private Function UpdateCommsControls() As Boolean

        Dim Setup As cCommsCfg_Courier = Extract_Courier_settings_from_Application()

        Me.numBusyHoldOffTime.Value = Setup.BusyHoldOffTime    'msec
        Me.numBusyCount.Value = Setup.BusyCount                  'counts
        Me.numResetResponseTime.Value = Setup.ResetResponseTime     'msec
        Me.numResponseTime.Value = Setup.ResponseTime  'msec
        Me.numTryCount.Value = Setup.TryCount                'counts
        Me.numTransmitDelayTime.Value = Setup.TransmitDelayTime   'msec
        Me.numGlobalTransmitTime.Value = Setup.GlobalTransmitTime  'msec

        Me.cmbPorts.Text = Setup.Port
        Me.cmbBaudRate.Text = Setup.BaudRate.ToString
        ' 11 Bit is shown for even parity, 10 Bit for anything else.
        Me.cmbFrameType.Text = IIf(Setup.Parity = IO.Ports.Parity.Even, "11 Bit", "10 Bit")

        Return True

    End Function
    ''' <summary>
    ''' Loads the controls from a registry set and always returns True, so OK is False in the
    ''' handler only when no key was opened.
    ''' </summary>
    Private Function UpdateCommsControls(ByVal rKey As RegistryKey) As Boolean

        ' Or evaluates both values; the warning is shown when either is 1, but the serial values
        ' are still loaded and used.
        If (CUInt(rKey.GetValue("UseEthernet", 0)) = 1) Or (CUInt(rKey.GetValue("UseModem", 0)) = 1) Then
            gMsgBox.MessageBox.Show(My.Resources.ERROR_IGNORE_ETHERNET_SETTINGS, My.Resources.VALUE_USER_CONFIGURATION, gMsgBox.Buttons.OK_Only, gMsgBox.InfoIcon.Error_Icon, gMsgBox.ButtonsLayout.Center_Aligned)
        End If

        Dim Setup As cCommsCfg_Courier = Extract_Courier_settings_from_Registry(rKey)

        Me.numBusyHoldOffTime.Value = Setup.BusyHoldOffTime    'msec
        Me.numBusyCount.Value = Setup.BusyCount                  'counts
        Me.numResetResponseTime.Value = Setup.ResetResponseTime     'msec
        Me.numResponseTime.Value = Setup.ResponseTime  'msec
        Me.numTryCount.Value = Setup.TryCount                'counts
        Me.numTransmitDelayTime.Value = Setup.TransmitDelayTime   'msec
        Me.numGlobalTransmitTime.Value = Setup.GlobalTransmitTime  'msec

        Me.cmbPorts.Text = Setup.Port
        Me.cmbBaudRate.Text = Setup.BaudRate.ToString
        Me.cmbFrameType.Text = IIf(Setup.Parity = IO.Ports.Parity.Even, "11 Bit", "10 Bit")

        Return True


    End Function
End Class

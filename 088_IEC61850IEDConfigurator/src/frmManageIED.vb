Imports System.ComponentModel
Imports System.IO
Imports System.Security

Public Partial Class frmManageIED

#Region " Local (to form) variable declarations "

    ''' <summary>
    ''' This is True only for the duration of the Size assignment in Restore_default_LookAndFeel.
    ''' </summary>
    Private m_InitDefaultLookAndFeel As Boolean = False 'boolean used to help obtain the initial look and feel - see cPaneBar class when it resizes

    ''' <summary>
    ''' The file type is taken from My.Settings.IEC_Edition when the form is created; later changes
    ''' to the setting do not affect this form.
    ''' </summary>
    Private Comms As New CommunicationsLib.cCommsCommand(cConsts.GetFileType(My.Settings.IEC_Edition))
    Private m_Device_restarted As Boolean = False
    Private m_CommsEstablished As Boolean = False
    ''' <summary>
    ''' While this is True, closing is cancelled and keep-alive ticks do nothing.
    ''' </summary>
    Private m_IAmBusy As Boolean = False
    Private m_Local_ICD_filename As String = String.Empty
    Private m_Device_ICD_filename As String = String.Empty

    'take a local copy of the SCL file names because these will be needed when extracting the SCL files
    Private m_ActiveSCLID As String = ""
    ''' <summary>
    ''' This is kept untrimmed, unlike the displayed text, and passed as is to cUploadConfiguration.
    ''' </summary>
    Private m_InActiveSCLID As String = ""

#End Region

    ''' <summary>
    ''' This method is called when the form is activated.  The method sets 
    ''' focus to the active bank SCL file ID box and enables the log off
    ''' button if log off is supported
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Form_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        'set focus to box on container
        txtSCLFileID_Active.Focus()

        Logoff_ToolStripButton.Enabled = Comms.IsLogOffSupported
    End Sub

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' A close while busy is cancelled, but look and feel and settings below are still saved on
        ' every attempt.
        If m_IAmBusy Then
            'prevent closure
            e.Cancel = True
        Else
            'tidy up
            KeepAlive_Timer.Enabled = False
            ' The timer is stopped first so that no later tick pings through the disposed Comms.
            Comms.Dispose()
            ' This removes the temporary ICD copy made by Extract_device_ICD, when one was made.
            If File.Exists(m_Local_ICD_filename) Then File.Delete(m_Local_ICD_filename)
        End If
        'save the current form look and feel
        SaveDefaultLookAndFeel()

        'save the settings
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Resizes the banks
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmManageIED_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'set the initial size of the boxes
        cgBoxActive.Collapse()
        ' Collapse comes before Expand so each box ends expanded.
        cgBoxActive.Expand()
        cgBoxInactive.Collapse()
        cgBoxInactive.Expand()
    End Sub

    Private Sub Form_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        'save the current form look and feel
        SaveDefaultLookAndFeel()
    End Sub

    Private Sub Close_ToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Close_ToolStripButton.Click
        'close the form
        Me.Close()
    End Sub

    Private Sub Logoff_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Logoff_ToolStripButton.Click
        Comms.Logoff()
        ' Logoff reports failure through OperationResult rather than by throwing.
        If Comms.OperationResult = False Then
            cApplicationMessageBox.Show(My.Resources.ERROR_LOGOFF_FAILED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub cmdExtractActive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExtractActive.Click
        Try
            ' Busy is set inside Try so the Finally clears it even when construction or Execute
            ' throws.
            SetControlBusyState(True)

            ' m_ActiveSCLID is whatever the last UpdateBankDetails stored, untrimmed; it is not
            ' re-read before the upload.
            Dim UploadCfgFileCmd As New cUploadConfiguration(MyParentControl, Me, CommunicationsLib.cCommsCommand.eUploadBufferSource.ACTIVE, m_ActiveSCLID, Comms)
            UploadCfgFileCmd.Execute()

        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message + vbNewLine + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetControlBusyState(False)
        End Try
    End Sub

    Private Sub cmdExtractInActive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExtractInActive.Click
        Try
            SetControlBusyState(True)

            Dim UploadCfgFileCmd As New cUploadConfiguration(MyParentControl, Me, CommunicationsLib.cCommsCommand.eUploadBufferSource.INACTIVE, m_InActiveSCLID, Comms)
            UploadCfgFileCmd.Execute()

        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message + vbNewLine + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetControlBusyState(False)
        End Try
    End Sub

    Private Sub Switch_banksToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Switch_banksToolStripButton.Click
        'change button state
        SetControlBusyState(True)

        ' These are attached on each switch. ActiveBankChanged detaches itself and
        ' AllowDeviceRestart, while DeviceRestarted detaches itself only when it is raised.
        AddHandler Comms.BankToggled, AddressOf ActiveBankChanged
        AddHandler Comms.AllowDeviceRestart, AddressOf AllowDeviceRestart
        AddHandler Comms.DeviceRestarted, AddressOf DeviceRestarted
        ' The handlers are attached before Execute because it is synchronous and raises these
        ' events during the call.
        Comms.Operation = CommunicationsLib.cCommsCommand.eOperation.SWITCH_BANK
        'NB The following call is synchronous
        Try
            Comms.Execute()
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message + vbNewLine + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
            SetControlBusyState(False)
            Exit Sub
        End Try

        ' This is set by ActiveBankChanged during Execute: to its Result, or to False after a
        ' restart without comms. On True, UpdateBankData clears the busy state; otherwise
        ' ActiveBankChanged has already done so.
        If mUpdateBankDataRequired Then
            UpdateBankData()
        End If

    End Sub

    Private Sub ExtractICD_ToolStripButton_Click(sender As Object, e As EventArgs) Handles ExtractICD_ToolStripButton.Click
        ' SecurityException is shown as a privileges error; any other failure of File.Copy, such as
        ' a read-only or locked target, is shown as an error.
        Try
            Dim Newfilename As String = String.Empty
            Using dlg As New SaveFileDialog
                dlg.CheckPathExists = True
                dlg.Title = My.Resources.TITLE_SAVE_FILE_AS
                dlg.AddExtension = True
                dlg.DefaultExt = ".icd"
                dlg.Filter = My.Resources.FILETYPE_ICD + " (icd)|*.icd"
                dlg.FileName = Path.GetFileName(m_Device_ICD_filename)
                ' Exit Sub inside Using still disposes the dialog.
                If Not dlg.ShowDialog(Me) = DialogResult.OK Then Exit Sub

                'filename to save the selected file:
                If String.IsNullOrEmpty(Path.GetExtension(dlg.FileName)) Then
                    ' DefaultExt reads back as "icd" because its setter drops the leading dot, so
                    ' a name such as "relay" becomes "relay.icd".
                    Newfilename = dlg.FileName + "." + dlg.DefaultExt
                Else
                    Newfilename = dlg.FileName
                End If

                'the dialog has already asked the user to confirm overwriting an existing file
                File.Copy(m_Local_ICD_filename, Newfilename, True)
            End Using

        Catch ex As SecurityException
            cApplicationMessageBox.Show(My.Resources.ERROR_INCORRECT_PRIVILEGES + vbCrLf + ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message + vbNewLine + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Refresh_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refresh_ToolStripButton.Click
        UpdateBankData()
    End Sub

    'prevent alert sounds when the users taps the key
    Private Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSCLFileID_Active.KeyDown, txtSCLFileVersion_Active.KeyDown, txtSCLFileID_InActive.KeyDown, txtSCLFileVersion_InActive.KeyDown
        'ignore the key but prevent the system alert from sounding
        e.SuppressKeyPress = True
        ' SuppressKeyPress also stops KeyPress, so the boxes ignore typing while still taking
        ' focus and selection.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' pings the IED, if possible
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub KeepAlive_Timer_Tick(sender As Object, e As EventArgs) Handles KeepAlive_Timer.Tick
        'ping the IED on each timer tick
        If Comms.IsKeepAliveRequired AndAlso m_IAmBusy = False Then
            ' Message boxes shown during a synchronous Execute pump messages, so a tick can arrive
            ' mid-operation. The m_IAmBusy check keeps it from sending a second command. The flag
            ' is set directly, not through SetControlBusyState, so buttons and cursor do not
            ' change during a ping.
            Try
                m_IAmBusy = True
                Comms.Operation = CommunicationsLib.cCommsCommand.eOperation.KEEP_ALIVE
                Comms.Execute()
            Catch
            Finally
                ' This is cleared in Finally, so a failed ping does not leave the form busy.
                m_IAmBusy = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' This method is called when the form is created.  The method calls the 
    ''' inherited forms initialisecomponent method before setting up the 
    ''' default form look and feel and setting the help properties for context
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()

        'the following cast is true
        Wizard_ToolStrip.Renderer = New WizardRenderer()

        ' Application.StartupPath has no trailing separator, so the HelpFile resource must begin
        ' with one.
        MyHelpProvider.HelpNamespace = Application.StartupPath + My.Resources.HelpFile

        'set help context for all controls
        Register_controls_help_keyword(Me.Controls, MyHelpProvider.GetHelpKeyword(Me))
    End Sub

    ''' <summary>
    ''' This returns True only when Comms initialises, no other window is open for this device
    ''' address, and the bank read succeeds. Exceptions are swallowed and give False.
    ''' </summary>
    Public Function PerformPreProcessing() As Boolean
        Dim [Continue] As Boolean = False
        'try connecting to the IED to get the SCL file names
        'ok lets try to start the comms and logon
        Try
            If Comms.Initialise Then

                'try a ping - don't mind if fails
                Try
                    ' Exceptions from each ping are discarded, and processing continues either
                    ' way.
                    Comms.Operation = CommunicationsLib.cCommsCommand.eOperation.KEEP_ALIVE
                    Comms.Execute()
                Catch pingex As Exception
                End Try

                Try
                    Comms.Operation = CommunicationsLib.cCommsCommand.eOperation.KEEP_ALIVE
                    Comms.Execute()
                Catch pingex As Exception
                End Try

                'NB The following call is synchronous
                Validate_and_fix_banks()

                'try and extract the ICD file - don't mind if not possible
                ExtractICD_ToolStripButton.Enabled = Extract_device_ICD()

                'do we have a window already open or do we need to create a new one?
                Dim FrmManageIEDAlreadyOpen As Boolean = False

                ' This form's own Tag is set only after this loop succeeds, so the loop never
                ' matches the form doing the search. A match focuses the existing window and makes
                ' this call return False.
                For Each MDIChildForm As Form In MyParentControl.TheMDIChildren
                    If MDIChildForm.Tag IsNot Nothing AndAlso TypeOf MDIChildForm Is frmManageIED AndAlso String.Equals(MDIChildForm.Tag.ToString, Comms.IEDAddressIdentifier) Then
                        MDIChildForm.Focus()
                        FrmManageIEDAlreadyOpen = True
                        Exit For
                    End If
                Next
                If FrmManageIEDAlreadyOpen = False Then
                    If UpdateBankData() Then
                        'retrieve the IED details and add to the form title text
                        Me.Text += " - " + My.Resources.VALUE_ADDRESS + ": " + Comms.IEDAddressIdentifier
                        ' This is the value the loop above compares against in other open windows.
                        Me.Tag = Comms.IEDAddressIdentifier  'save the IED IP address as a tag - this will be used as a primary key
                        [Continue] = True
                    End If
                End If
            End If
        Catch
        Finally
            ' This runs on every outcome, holding the calling thread for 1000 ms.
            Threading.Thread.Sleep(1000)                   'pause to allow screen to recover from earlier bsod
            Restore_default_LookAndFeel()
        End Try

        ' Only Comms is released here; the form is neither closed nor disposed.
        If Not [Continue] Then
            'will need to remove this form as something has gone wrong
            Comms.Dispose()
        End If
        Return [Continue]
    End Function

    Public Function UpdateBankData() As Boolean
        'change button state
        SetControlBusyState(True)
        ' This paints the busy state before the synchronous Execute below blocks the UI thread.
        Me.Refresh()

        'now run the refresh of the device sltHardware information
        Refresh_bank_details(My.Resources.STATUS_MANAGE_BANKS_READING_DATA, My.Resources.STATUS_MANAGE_BANKS_READING_DATA, My.Resources.STATUS_MANAGE_BANKS_READING_DATA, My.Resources.STATUS_MANAGE_BANKS_READING_DATA)
        Try
            Comms.Operation = CommunicationsLib.cCommsCommand.eOperation.EXTRACT_BANK_DETAILS
            'NB The following call is synchronous
            Comms.Execute()

            ' This is called even when OperationResult is False. Empty or NOT_AVAILABLE values
            ' then show as VALUE_NO_INFO_AVAILABLE.
            UpdateBankDetails(Comms.BankDetails(CommunicationsLib.cCommsCommand.DATA_TYPE.ACTIVE_SCLID), Comms.BankDetails(CommunicationsLib.cCommsCommand.DATA_TYPE.ACTIVE_SCLVERSION), Comms.BankDetails(CommunicationsLib.cCommsCommand.DATA_TYPE.INACTIVE_SCLID), Comms.BankDetails(CommunicationsLib.cCommsCommand.DATA_TYPE.INACTIVE_SCLVERSION), Comms.OperationResult)
            Return Comms.OperationResult

        Catch
            ' The busy state is cleared here because UpdateBankDetails, which normally clears it,
            ' did not complete.
            SetControlBusyState(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the panels depending on the data passed to this method
    ''' </summary>    
    ''' <remarks></remarks>
    Private Sub Refresh_bank_details(ByVal Active_ID As String, ByVal Active_Ver As String, ByVal InActive_ID As String, ByVal InActive_Ver As String)
        'freeze the layout pane while updating the values
        cgBoxActive.SuspendLayout()
        cgBoxInactive.SuspendLayout()

        Set_bank_value(txtSCLFileID_Active, Active_ID)
        Set_bank_value(txtSCLFileVersion_Active, Active_Ver)
        Set_bank_value(txtSCLFileID_InActive, InActive_ID)
        Set_bank_value(txtSCLFileVersion_InActive, InActive_Ver)

        'thaw the layout
        Me.Refresh()
        cgBoxActive.ResumeLayout()
        cgBoxInactive.ResumeLayout()
    End Sub

    Private Sub Set_bank_value(ByRef Bank As TextBox, Info As String)
        If String.IsNullOrEmpty(Info) OrElse Info.Equals(My.Resources.NOT_AVAILABLE) Then
            ' SetControlBusyState compares against this exact text, so a device value equal to it
            ' also disables the extract button.
            Bank.Text = My.Resources.VALUE_NO_INFO_AVAILABLE
            Bank.ForeColor = SystemColors.GrayText
        Else
            Bank.Text = Info
            Bank.ForeColor = SystemColors.WindowText
        End If
    End Sub

    Private Sub Validate_and_fix_banks()
        Comms.Operation = CommunicationsLib.cCommsCommand.eOperation.VALIDATE_BANKS
        'NB The following call is synchronous
        Comms.Execute()
        Dim Result As Boolean = Comms.OperationResult
    End Sub

    Private Function Extract_device_ICD() As Boolean
        Dim Result As Boolean = True
        Try
            'change button state
            SetControlBusyState(True)

            'ok lets extract the ICD file
            m_Local_ICD_filename = Path.GetTempFileName
            ' The empty .tmp file GetTempFileName creates is deleted; only its name is kept.
            File.Delete(m_Local_ICD_filename)
            m_Local_ICD_filename = Path.ChangeExtension(m_Local_ICD_filename, "ICD")
            ' File.Delete does not throw for an absent file. This clears any leftover file with
            ' the .ICD name, e.g. "tmp1A2B.tmp" gives "tmp1A2B.ICD".
            File.Delete(m_Local_ICD_filename)

            Comms.Operation = CommunicationsLib.cCommsCommand.eOperation.EXTRACT_ICD
            Comms.Filename = m_Local_ICD_filename
            'NB The following call is synchronous
            Comms.Execute()

            Result = Comms.OperationResult
            ' OperationInfo becomes the default name offered by the ICD save dialog.
            If Result Then m_Device_ICD_filename = Comms.OperationInfo
        Catch
            Result = False
        Finally
            'change button state
            SetControlBusyState(False)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' This method resizes the form to the client size of the parent form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Restore_default_LookAndFeel()
        'directly resize the form client size to the parents size - this reuslts in the panelbars being set correctly
        m_InitDefaultLookAndFeel = True
        Me.Size = CType(MyParentControl, Form).ClientSize
        m_InitDefaultLookAndFeel = False
    End Sub

    ''' <summary>
    ''' This method is called to set the default form look and feel.  The method
    ''' must be called when the form is resized or shown for the first time
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveDefaultLookAndFeel()
    End Sub

    Private ReadOnly Property MyParentControl As IMainForm
        Get
            ' The form must be hosted by an IMainForm, as MDI parent or as Parent, and
            ' Restore_default_LookAndFeel also needs that host to be a Form.
            Return CType(IIf(Me.IsMdiChild, Me.MdiParent, Me.Parent), IMainForm)
        End Get
    End Property

    Private ReadOnly Property MyParentCentrePoint As System.Drawing.Point
        Get
            Dim ParentLocation As Point = IIf(Me.IsMdiChild, Me.MdiParent.Location, Me.Parent.Location)
            Dim ParentSize As Size = IIf(Me.IsMdiChild, Me.MdiParent.Size, Me.Parent.Size)
            Return New Point(ParentLocation.X + (ParentSize.Width / 2), ParentLocation.Y + (ParentSize.Height / 2))
        End Get
    End Property

    Private mUpdateBankDataRequired As Boolean

    Private Sub ActiveBankChanged(ByVal Result As Boolean) 'not good when in invokewaitdialogbox
        RemoveHandler Comms.BankToggled, AddressOf ActiveBankChanged
        RemoveHandler Comms.AllowDeviceRestart, AddressOf AllowDeviceRestart
        ' A restart without re-established comms is fatal for this window. Both flags come from
        ' DeviceRestarted, if it ran before this.
        If m_Device_restarted AndAlso m_CommsEstablished = False Then
            mUpdateBankDataRequired = False
            cApplicationMessageBox.Show(My.Resources.ERROR_FATAL_NO_COMMS_ON_RESTART, MessageBoxButtons.OK, MessageBoxIcon.Error)
            'a fatal error has occured - must close this window
            SetControlBusyState(False)
            ' Busy was cleared on the line above. With m_IAmBusy still True, Form_Closing would
            ' cancel this close and leave Comms open.
            Me.Close() 'will have to perform some close down process that stops the keep alimve timer.....
        Else
            mUpdateBankDataRequired = Result
            ' The flags are reset so the next switch does not see this switch's restart state.
            m_Device_restarted = False
            m_CommsEstablished = False
            ' When Result is True, the busy state stays set until the UpdateBankData run after
            ' Execute clears it.
            If Not Result Then
                'restore control state as we did not get an update from the active bank changed handler
                SetControlBusyState(False)
            End If
        End If
    End Sub

    Private Delegate Sub InvokeActiveBankChangedDelegate(ByVal Result As Boolean)

    Private Delegate Sub InvokeUpdateControlDelegate(ByVal ActiveSCLID As String, ByVal ActiveSCLVersion As String, ByVal InActiveSCLID As String, ByVal InActiveSCLVersion As String, ByVal Result As Boolean)

    Public Sub UpdateBankDetails(ActiveSCLID As String, ActiveSCLVersion As String, InActiveSCLID As String, InActiveSCLVersion As String, Result As Boolean)
        If Me.InvokeRequired Then
            Dim DeviceUpdateDelegate As New InvokeUpdateControlDelegate(AddressOf UpdateBankDetails)
            Me.Invoke(DeviceUpdateDelegate, New Object() {ActiveSCLID, ActiveSCLVersion, InActiveSCLID, InActiveSCLVersion, Result})
        Else
            're-record the scd file
            m_ActiveSCLID = ActiveSCLID
            m_InActiveSCLID = InActiveSCLID

            ' This must run before SetControlBusyState(False), which enables each extract button
            ' only when its ID box does not show VALUE_NO_INFO_AVAILABLE. None of the four strings
            ' may be Nothing, as each is trimmed; from UpdateBankData that case ends in its Catch.
            Refresh_bank_details(ActiveSCLID.Trim, ActiveSCLVersion.Trim, InActiveSCLID.Trim, InActiveSCLVersion.Trim)

            'if comms established then we need to restart keep alive - if it fails then the background thread will handle this
            SetControlBusyState(False)
        End If
    End Sub

    Public Sub DeviceRestarted(ByVal Comms_established As Boolean)
        ' Invoke blocks the raising thread until the flags are set on the UI thread.
        If Me.InvokeRequired Then
            Dim devicerestartedDelegate As New InvokeActiveBankChangedDelegate(AddressOf DeviceRestarted)
            Me.Invoke(devicerestartedDelegate, New Object() {Comms_established})
        Else
            m_CommsEstablished = Comms_established
            m_Device_restarted = True
            RemoveHandler Comms.DeviceRestarted, AddressOf DeviceRestarted
        End If
    End Sub

    ''' <summary>
    ''' The answer goes back to Comms through the ByRef argument; only Yes sets True.
    ''' </summary>
    Public Sub AllowDeviceRestart(ByRef Restart As Boolean)
        If cApplicationMessageBox.Show(My.Resources.MSGBOX_DEVICE_REQ_RESTART + vbCrLf + My.Resources.MSGBOX_RESTART_IED_Q, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Restart = True
        Else
            Restart = False
        End If
    End Sub

    ''' <summary>
    ''' Enables / disables the controls depending on the state of the argument passed
    ''' </summary>
    ''' <param name="Busy"></param>
    ''' <remarks></remarks>
    Private Sub SetControlBusyState(ByVal Busy As Boolean)
        If Me.InvokeRequired Then
            Dim waitStateDelegate As New InvokeSetControlBusyState(AddressOf SetControlBusyState)
            Me.Invoke(waitStateDelegate, New Object() {Busy})
        Else
            'switch cursor
            MyParentControl.SetWaitCursor(Busy)

            'enable disable controls
            Switch_banksToolStripButton.Enabled = Not Busy
            Refresh_ToolStripButton.Enabled = Not Busy
            cmdExtractActive.Enabled = Not Busy And Not txtSCLFileID_Active.Text.Equals(My.Resources.VALUE_NO_INFO_AVAILABLE)
            cmdExtractInActive.Enabled = Not Busy And Not txtSCLFileID_InActive.Text.Equals(My.Resources.VALUE_NO_INFO_AVAILABLE)

            Close_ToolStripButton.Enabled = Not Busy
            Logoff_ToolStripButton.Enabled = Not Busy
            'refresh the form
            MyParentControl.Refresh()
            m_IAmBusy = Busy
        End If
    End Sub

    Private Delegate Sub InvokeSetControlBusyState(ByVal Value As Boolean)

    ''' <summary>
    ''' This sub sets the help keyword on any control without one - it is recursive
    ''' and intended to be called from the constructor.  If there is no help keyword for
    ''' the control but one to be set for the parent, then this is used instead.
    ''' </summary>
    ''' <param name="Parent"></param>
    ''' <remarks></remarks>
    Private Sub Register_controls_help_keyword(ByRef Parent As Object, ByVal HelpKeyword As String)
        ' Parent must enumerate as controls, e.g. a ControlCollection. Only controls without a
        ' keyword are given one.
        For Each ctrl As Control In Parent
            If String.IsNullOrEmpty(MyHelpProvider.GetHelpKeyword(ctrl)) Then
                MyHelpProvider.SetHelpKeyword(ctrl, HelpKeyword)
                MyHelpProvider.SetHelpNavigator(ctrl, HelpNavigator.Topic)
            End If
            'recursive call
            If ctrl.Controls.Count > 0 Then
                ' Children receive the keyword passed in, not ctrl's own, so a control's own
                ' keyword is not handed down. ToolStrip items are not in Controls and are not
                ' visited.
                Register_controls_help_keyword(ctrl.Controls, HelpKeyword)
            End If
        Next
    End Sub

    ''' <summary>
    ''' This paints a vertical gradient over the base background and a border around each button.
    ''' </summary>
    Friend Class WizardRenderer
        Inherits System.Windows.Forms.ToolStripProfessionalRenderer

        Protected Overrides Sub Initialize(ByVal ts As System.Windows.Forms.ToolStrip)

            MyBase.Initialize(ts)

        End Sub

        Protected Overrides Sub OnRenderToolStripBackground(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)

            MyBase.OnRenderToolStripBackground(e)

            Using brush As New Drawing2D.LinearGradientBrush _
                (e.ToolStrip.ClientRectangle, ProfessionalColors.ToolStripGradientBegin, _
                ProfessionalColors.ToolStripGradientEnd, 90.0F, True)
                e.Graphics.FillRectangle(brush, e.AffectedBounds)
            End Using

        End Sub

        Protected Overrides Sub OnRenderButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)

            MyBase.OnRenderButtonBackground(e)

            Dim g As Graphics = e.Graphics
            Dim Tsb As ToolStripButton = CType(e.Item, ToolStripButton)

            Dim Ac As Integer = 1
            ' Width and height are reduced by one because DrawRectangle covers one extra pixel. An
            ' 82x28 button gives an 81x27 rectangle spanning pixels 0 to 81 and 0 to 27.
            Dim rc As Rectangle = New Rectangle(0, 0, (e.Item.Width - 1) * Ac, (e.Item.Height - 1) * Ac)
            Using PenBorder As Pen = New Pen(ProfessionalColors.ToolStripBorder)
                If PenBorder IsNot Nothing Then
                    g.DrawRectangle(PenBorder, rc)
                End If
            End Using

        End Sub

    End Class
End Class

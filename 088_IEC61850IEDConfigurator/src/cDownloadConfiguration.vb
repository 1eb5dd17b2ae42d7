' Builds a binary configuration image for one IED and downloads it over a CommunicationsLib
' connection. Execute chooses a path by IEC edition. Edition 1 derives MCL data from the SCL file,
' filters it and encodes it to an MCB temp file. Other editions go through GenerateBinaryFileEd2,
' which may generate, merge and validate a CID before converting it. One comms object then runs
' identify, MCL version check, download and an optional bank switch, and that switch's events set
' shared flags that SwitchBank and Refresh_dialogs read afterwards. While one download runs, a
' call to Execute on any instance is refused.
Imports CommunicationsLib.cCommsCommand
Imports SCLLib.IEC_Edition

Public Class cDownloadConfiguration
  Inherits cCommand

  Private m_ParentForm As IMainForm
  Private m_Filename As String = String.Empty
  ''' <summary>
  ''' Starts as an empty object, so the edition 1 path can still filter and encode when no SCL
  ''' filename was given.
  ''' </summary>
  Private m_MCLData As New MCLLib.cMCLData
  Private m_IEDData As SCLLib.cIEDIdentification
  ''' <summary>
  ''' Shared across all instances. The in-progress guard spans every download, and the bank-switch
  ''' and restart flags are written by comms event handlers and read after Comms.Execute returns.
  ''' </summary>
  Private Shared m_InProgress As Boolean = False
  Private Shared m_BankSwitchResult As Boolean = False
  Private Shared m_Device_restart_req As Boolean = False
  Private Shared m_Device_restarted As Boolean = False
  Private Shared m_CommsEstablished As Boolean = False

  ''' <summary>
  ''' Each constructor keeps the results of Clone rather than the caller's objects, so the download
  ''' works on the cloned identification and MCL data.
  ''' </summary>
  Sub New(ParentForm As IMainForm, Filename As String, IEDData As SCLLib.cIEDIdentification)
    m_ParentForm = ParentForm
    m_Filename = Filename
    m_IEDData = CType(IEDData.Clone, SCLLib.cIEDIdentification)
  End Sub

  Sub New(ParentForm As IMainForm, MCLData As MCLLib.cMCLData, IEDData As SCLLib.cIEDIdentification)
    m_ParentForm = ParentForm
    m_MCLData = CType(MCLData.Clone, MCLLib.cMCLData)
    m_IEDData = CType(IEDData.Clone, SCLLib.cIEDIdentification)
  End Sub

  Sub New(ParentForm As IMainForm, CIDFilename As String, MCLData As MCLLib.cMCLData, IEDData As SCLLib.cIEDIdentification)
    m_ParentForm = ParentForm
    m_Filename = CIDFilename
    m_MCLData = CType(MCLData.Clone, MCLLib.cMCLData)
    m_IEDData = CType(IEDData.Clone, SCLLib.cIEDIdentification)
  End Sub

  ''' <summary>
  ''' Any failure inside is rethrown as a new exception whose text is the fatal-download resource
  ''' plus the original message. The Finally block disposes comms, deletes the temp binary, resets
  ''' status and the wait cursor, and clears the guard.
  ''' </summary>
  Public Overrides Sub Execute()
    Dim mcl_filtered As New MCLLib.cMCLData
    Dim comms As CommunicationsLib.cCommsCommand = Nothing
    Dim bin_filename As String = String.Empty
    ' The guard is checked before the Try, so a refused call does not reach the Finally block and
    ' cannot clear the running download's in-progress flag.
    If m_InProgress Then
      MsgBox("In progress")
      Exit Sub
    End If
    Try
      m_InProgress = True
      Dim IsDownloadGenerated As Boolean = False
      m_ParentForm.SetWaitCursor(True)
      '**For edition 1 we do not have a CID file, so we need to create MCLData from the SCL file
      If My.Settings.IEC_Edition = 1.0 Then
        If String.IsNullOrEmpty(m_Filename) = False Then 'This could be and empty product definition, in which case there is no SCL file
          m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_GENERATING_MCL)
          Dim MCL As New MCLLib.cMCL(m_Filename)
          AddHandler MCL.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
          m_MCLData = MCL.GenerateMCLFromSCL(m_IEDData).Clone
        End If
        'Filter the data in readiness
        Dim filter As New MCLLib.cMCLFilter
        filter.FilterMCLData(m_MCLData, mcl_filtered)
        '**Generate binary configuration file
        m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_GENERATING_MCB)
        ' GetTempFileName creates an empty file whose path the encoder writes into; Finally
        ' deletes it.
        bin_filename = System.IO.Path.GetTempFileName
        Dim mcb As New MCLLib.cMCB
        AddHandler mcb.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
        IsDownloadGenerated = mcb.EncodeMCLToMCB(mcl_filtered, m_IEDData, bin_filename)
      Else
        bin_filename = System.IO.Path.GetTempFileName
        IsDownloadGenerated = GenerateBinaryFileEd2(bin_filename)
      End If
      If IsDownloadGenerated Then
        m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_PERFORMING_DOWNLOAD)
        '**Now check that it is suitable for the product
        Dim DeviceIDs() As String = New String() {}
        Dim ProductType As PRODUCT_TYPE
        ' Like patterns pick the product family. Px40 and Px30 are checked against the IED's model
        ' numbers and Mx70 against the MCL UniqueID alone. If no pattern matches, ProductType
        ' keeps its default value and DeviceIDs stays empty, so Verify_Identity returns False and
        ' the user is asked whether to continue.
        If m_IEDData.IEDType Like "P?4*" Then
          ProductType = PRODUCT_TYPE.Px40
          DeviceIDs = CType(m_IEDData.ModelNumbers.Clone, String())
        ElseIf m_IEDData.IEDType Like "P?3*" OrElse m_IEDData.IEDType Like "PX ?3*" OrElse m_IEDData.IEDType Like "C?3*" OrElse m_IEDData.IEDType Like "CX ?3*" Then
          ProductType = PRODUCT_TYPE.Px30
          DeviceIDs = CType(m_IEDData.ModelNumbers.Clone, String())
        ElseIf m_IEDData.IEDType Like "M?7*" Then
          ProductType = PRODUCT_TYPE.Mx70
          System.Array.Resize(DeviceIDs, 1)
          DeviceIDs(0) = New String(m_MCLData.IEDDetails.UniqueID)
        End If
        comms = New CommunicationsLib.cCommsCommand(ProductType, cConsts.GetFileType(CType(My.Settings.IEC_Edition, SCLLib.IEC_Edition)))
        ' When Initialise fails nothing is downloaded, and the Finally cleanup still runs.
        If comms.Initialise() Then
          '**Verify that the downloaded file will run on the product to be downloaded to
          Dim IsContinueRequired As Boolean = True
          If Verify_Identity(comms, DeviceIDs) = False Then
            ' An identity mismatch is only a warning; answering Yes carries on with the download.
            If cApplicationMessageBox.Show(My.Resources.ERROR_UNSUPPORTED_DEVICE + vbNewLine + My.Resources.ERROR_CONTINUE_DOWNLOAD, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
              IsContinueRequired = False
            End If
          End If
          If IsContinueRequired Then
            Dim Result As String = String.Empty
            '**Verify that this MCL file is compatible.
            If Verify_MCL_Version_Compatibility(comms, m_MCLData.Version) Then
              comms.Operation = eOperation.DOWNLOAD
              comms.Filename = bin_filename
              comms.Execute()
              ' Result stays empty on a failed download, and Show_completion_dialog then shows
              ' nothing.
              If comms.OperationResult Then
                If My.Settings.IEC_Edition <> 1.0 Then
                  'Very quick return to the device to override the processor protection timer.
                  System.Threading.Thread.Sleep(1000)
                End If
                Result = My.Resources.STATUS_DOWNLOAD_SUCCESSFUL
                SwitchBank(comms, Result)
              End If
              ' Open IED windows are refreshed even when the download itself failed.
              Refresh_dialogs(comms.IEDAddressIdentifier)
              Show_completion_dialog(Result)
            End If
          End If
          '**Add in a delay to ensure the downloaded terminal configuration has been correctly processed by the P40+
          If ProductType = PRODUCT_TYPE.Px40 Then
            ' 100 passes of 10 ms give about one second, and DoEvents keeps the UI responsive
            ' during the wait.
            For idx = 1 To 100
              Application.DoEvents()
              System.Threading.Thread.Sleep(10)
            Next
          End If
        End If
      End If
    Catch ex As Exception
      Throw New Exception(My.Resources.ERROR_FATAL_DOWNLOADING + vbNewLine + ex.Message)
    Finally
      If comms IsNot Nothing Then
        comms.Dispose()
      End If
      If System.IO.File.Exists(bin_filename) Then
        System.IO.File.Delete(bin_filename)
      End If
      m_ParentForm.ResetStatus()
      m_ParentForm.SetWaitCursor(False)
      m_InProgress = False
    End Try
  End Sub

  ''' <summary>
  ''' Called here only after a successful download, and it appends to the caller's message. Restart
  ''' flags are cleared before Execute so that only events raised by this switch count. A restart
  ''' that was requested but never reported adds the restart-required note.
  ''' </summary>
  Private Sub SwitchBank(ByRef Comms As CommunicationsLib.cCommsCommand, ByRef ResultantMessage As String)
    'Placed here so that it can be called from all pathways - errors etc
    If Perform_bank_switch() Then
      Comms.Operation = CommunicationsLib.cCommsCommand.eOperation.SWITCH_BANK
      AddHandler Comms.BankToggled, AddressOf ActiveBankChanged
      AddHandler Comms.AllowDeviceRestart, AddressOf AllowDeviceRestart
      AddHandler Comms.DeviceRestarted, AddressOf DeviceRestarted
      m_Device_restart_req = False
      m_Device_restarted = False
      Comms.Execute()
      ' ActiveBankChanged sets m_BankSwitchResult when the comms object raises BankToggled during
      ' Execute.
      If m_BankSwitchResult Then
        ResultantMessage &= " " & My.Resources.STATUS_ACTIVE_BANK_CHANGED
      End If
    End If
    If m_Device_restart_req AndAlso m_Device_restarted = False Then
      ResultantMessage &= vbNewLine + vbNewLine + My.Resources.STATUS_RESTART_REQD
    End If
  End Sub
  Public ReadOnly Property InProgress As Boolean
    Get
      Return m_InProgress
    End Get
  End Property

  ''' <summary>
  ''' Identify returns the device's model string in OperationInfo. Each supported model is
  ''' normalised, compared with that string, and the first match returns True. An empty model list
  ''' returns False.
  ''' </summary>
  Private Function Verify_Identity(ByRef Comms As CommunicationsLib.cCommsCommand, SupportedModels As String()) As Boolean
    Comms.Operation = eOperation.IDENTIFY_DEVICE
    Comms.Execute()
    If Comms.OperationResult = False Then
      Return False
    Else
      Dim IsP149V13xOrGreater As Boolean = False
      For Each ModelNumber In SupportedModels
        ' For these families a lowercase v becomes a hyphen, and the model is cut to the length of
        ' the device string.
        If ModelNumber Like "P?3*" OrElse ModelNumber Like "C?3*" Then
          IsP149V13xOrGreater = True
          'Exists specifically for P149V13x up
          If ModelNumber.Contains("v") Then
            ModelNumber = ModelNumber.Replace("v", "-")
          End If
          ModelNumber = Left(ModelNumber, Comms.OperationInfo.Length)
        ElseIf (ModelNumber Like "P?4*") Then
          If ModelNumber.Contains("(") Then
            ' Drops the parenthesised suffix and the character before it. For example, "ABC (x)"
            ' has "(" at index 4, which gives Substring(0, 3) = "ABC".
            ModelNumber = ModelNumber.Substring(0, ModelNumber.IndexOf("(") - 1).Trim()
          End If
        ElseIf (ModelNumber Like "M?7*") Then
          ModelNumber = Left(ModelNumber, Comms.OperationInfo.Length)
        End If

        'Protect against indeterminate lengths of string for the wildcard characters
        Dim TrimmedDeviceData As String = Left(Comms.OperationInfo, ModelNumber.Length)
        Dim model_no_arr() As Char = ModelNumber.ToCharArray()
        Dim device_info_arr() As Char = TrimmedDeviceData.ToCharArray()
        ' Copies wildcard positions from the model into the device string, so ? and * match any
        ' character. For example, model "AB?D" against device "ABXD" becomes "AB?D" on both sides
        ' and compares equal.
        For i As Integer = 0 To device_info_arr.GetUpperBound(0)
          If model_no_arr(i) = "?"c Then
            device_info_arr(i) = "?"c
          End If
          If model_no_arr(i) = "*"c Then
            device_info_arr(i) = "*"c
          End If
        Next
        TrimmedDeviceData = New String(device_info_arr)
        ' Once a P?3 or C?3 model is seen, the flag stays True for later models in the loop. Both
        ' strings then lose their leading letters before the comparison.
        If IsP149V13xOrGreater Then
          TrimmedDeviceData = RemoveTrailingLetters(TrimmedDeviceData)
          ModelNumber = RemoveTrailingLetters(ModelNumber)
        End If
        If TrimmedDeviceData = ModelNumber Then
          Return True
        End If
      Next
      Return False
    End If
  End Function

  ''' <summary>
  ''' Strips the run of letters at the start of the string, up to the first non-letter. "AB12C"
  ''' stops at index 2 and returns "12C", and an all-letter string returns empty.
  ''' </summary>
  Private Function RemoveTrailingLetters(toTrim As String) As String
    If String.IsNullOrEmpty(toTrim) = True Then
      Return toTrim
    Else
      Dim StartIdx As Integer = 0
      For Each ch In toTrim
        If Char.IsLetter(ch) = False Then
          Exit For
        End If
        StartIdx += 1
      Next
      If toTrim.Length = StartIdx Then
        Return String.Empty
      Else
        Return toTrim.Substring(StartIdx, toTrim.Length - StartIdx)
      End If
    End If
  End Function

  ''' <summary>
  ''' Reads the device's MCL version as "major.minor" text, and only the major numbers must match.
  ''' For example, "3.7" on the device accepts MCL data with major version 3, whatever its minor. A
  ''' missing part or a value outside 0-255 throws, is reported in the Catch and returns False.
  ''' </summary>
  Private Function Verify_MCL_Version_Compatibility(ByRef Comms As CommunicationsLib.cCommsCommand, Version As MCLLib.cMCL_Version_info) As Boolean
    Try
      Comms.Operation = eOperation.EXTRACT_MCL_VERSION
      Comms.Execute()
      If Comms.OperationResult = False Then
        Return False
      End If
      Dim ProductMCLVersioning As New MCLLib.cMCL_Version_info
      ProductMCLVersioning.Major_version = Byte.Parse(Comms.OperationInfo.Split(CType(".", Char))(0))
      ProductMCLVersioning.Minor_version = Byte.Parse(Comms.OperationInfo.Split(CType(".", Char))(1))
      If Version.Major_version = ProductMCLVersioning.Major_version Then
        Return True
      End If
      cApplicationMessageBox.Show(My.Resources.MSGBOX_MCL_VER_NOT_COMPATIBLE + vbNewLine + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return False
    Catch ex As Exception
      ' A NotImplementedException from the comms layer counts as compatible, so the download
      ' proceeds.
      If TypeOf ex Is NotImplementedException Then
        'This behaviour is intensional, and is what happens when we attempt to verify the MCL version against old firmware.
        Return True
      End If
      cApplicationMessageBox.Show(ex.Message + vbNewLine + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return False
    End Try
  End Function

  'Bank switch related events
  '**************************
  Private Sub ActiveBankChanged(Result As Boolean)
    m_BankSwitchResult = Result
  End Sub
  ''' <summary>
  ''' Sets the ByRef answer that the comms layer reads back. A restart counts as requested whichever
  ''' answer the user gives.
  ''' </summary>
  Public Sub AllowDeviceRestart(ByRef Restart As Boolean)
    If cApplicationMessageBox.Show(My.Resources.MSGBOX_DEVICE_REQ_RESTART + vbNewLine + My.Resources.MSGBOX_RESTART_IED_Q, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
      Restart = True
    Else
      Restart = False
    End If
    m_Device_restart_req = True
  End Sub
  ''' <summary>
  ''' Records whether communication came back after the restart. Refresh_dialogs uses this to choose
  ''' between closing and refreshing the matching window.
  ''' </summary>
  Public Sub DeviceRestarted(Comms_established As Boolean)
    m_CommsEstablished = Comms_established
    m_Device_restarted = True
  End Sub
  '**************************

  Private Sub Refresh_dialogs(IED_Addr As String)
    'Note: Although the device address does not change during a session, it can change between sessions. The unique ID attribute does not change however
    For Each child In m_ParentForm.TheMDIChildren
      ' Only the first frmManageIED window whose Tag text equals the comms address is handled.
      If (child.Tag IsNot Nothing) AndAlso (child.GetType Is GetType(frmManageIED)) AndAlso (String.Equals(child.Tag.ToString, IED_Addr)) Then
        'If child's address matches then annoy the user(temporarily) by closing the window as its data is now invalid.
        If m_Device_restarted AndAlso Not m_CommsEstablished Then
          'Need to warn the user that comms were not subsequently established. Do not need to annoy the user elsewhere.
          cApplicationMessageBox.Show(My.Resources.ERROR_FATAL_NO_COMMS_ON_RESTART, MessageBoxButtons.OK, MessageBoxIcon.Error)
          child.Close()
        Else
          DirectCast(child, frmManageIED).UpdateBankData()
        End If
        Exit For
      End If
    Next
  End Sub

  ''' <summary>
  ''' Ticking the checkbox stores the always-activate setting even if the user answers No, so later
  ''' downloads switch without asking.
  ''' </summary>
  Private Function Perform_bank_switch() As Boolean
    If My.Settings.Options_Always_Activate_After_Download = True Then
      'Perform switch without yielding control back to the user.
      Return True
    Else
      'Request permission from the user to perform the switch.
      Dim UserResponse As Boolean = False
      Dim CheckBoxResult As Windows.Forms.CheckState
      If cApplicationMessageBox.Show(My.Resources.MSGBOX_MAKE_DOWNLOADED_CONFIG_ACTIVE, MessageBoxButtons.YesNo, MessageBoxIcon.Question, My.Resources.MSGBOX_ALWAYS_MAKE_DOWNLOADED_CONFIG_ACTIVE, CheckState.Unchecked, CheckBoxResult) = Windows.Forms.DialogResult.Yes Then
        UserResponse = True
      End If
      If CheckBoxResult = CheckState.Checked Then
        My.Settings.Options_Always_Activate_After_Download = True
        My.Settings.Save()
      End If
      Return UserResponse
    End If
  End Function

  Private Sub Show_completion_dialog(Message As String)
    ' An empty message, as after a failed download, shows nothing. Ticking the checkbox suppresses
    ' this box for later downloads.
    If String.IsNullOrEmpty(Message) = False AndAlso My.Settings.Inihibit_Download_Complete_MsgBox = False Then
      'Permit the user to turn off the message box.
      Dim result As Windows.Forms.CheckState
      cApplicationMessageBox.Show(Message, MessageBoxButtons.OK, MessageBoxIcon.Information, My.Resources.MSGBOX_DO_NOT_SHOW_AGAIN, CheckState.Unchecked, result)
      If result = CheckState.Checked Then
        My.Settings.Inihibit_Download_Complete_MsgBox = True
        My.Settings.Save()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns True only when a binary was written to BinFileName. A .CID input goes straight to
  ''' conversion using the MCL data passed to the constructor. Other extensions regenerate m_MCLData
  ''' from the SCL file and are validated first. A .SCD is also filtered and merged into a
  ''' corrigendum template, chosen through frmNewMCL, to make a temporary CID.
  ''' </summary>
  Private Function GenerateBinaryFileEd2(ByRef BinFileName As String) As Boolean
    Dim tempFile As String = ""
    GenerateBinaryFileEd2 = False

    Dim mclFiltered As New MCLLib.cMCLData

    Try
      Dim CorrSCLFName As String = m_Filename
      Dim FileExtension As String = IO.Path.GetExtension(m_Filename).ToUpperInvariant
      If FileExtension <> ".CID" Then
        'The data has arrived as an SCL file.
        m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_GENERATING_MCL)
        Dim MCL As New MCLLib.cMCL(m_Filename)
        AddHandler MCL.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
        m_MCLData = MCL.GenerateMCLFromSCLEd2(m_IEDData)
        RemoveHandler MCL.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
        ' For an SCD, CorrSCLFName is cleared and set again only if encoding into the template
        ' succeeds.
        If FileExtension = ".SCD" Then
          CorrSCLFName = ""
          'Filter the data in readiness
          Dim filter As New MCLLib.cMCLFilter
          filter.FilterMCLDataEd2(m_MCLData, mclFiltered)

          '**Apply MCL to SCL file to create CID
          m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_SAVING_MCL_DATA)
          Dim CorrSclFile As New frmNewMCL(m_MCLData.IEDDetails.UniqueID)
          If CorrSclFile.PerformPreProcessing = True Then
            'User elected not to provide a corrigendum to this SCD. As we are working against an
            'SCD file this is mandatory.
            Throw New Exception(My.Resources.ERROR_CORR_ICD_FILE_NOT_FOUND.Replace("#", m_MCLData.IEDDetails.IEDName))
          End If

          tempFile = IO.Path.GetTempFileName()
          ' Only the path string changes. The .tmp file that GetTempFileName created stays on disk
          ' until Finally removes it.
          tempFile = IO.Path.ChangeExtension(tempFile, ".CID")
          Dim CommsLib As New CIDLib.SCL_DATA_MODEL.cSCLMCLWrapper(mclFiltered, CorrSclFile.Template_filename, tempFile)
          AddHandler CommsLib.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
          If CommsLib.EncodeMCLIntoSCL(My.Settings.SCL_SchemaVersion) Then
            CorrSCLFName = tempFile
          End If
          RemoveHandler CommsLib.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
        End If
        'Validate the generated ICD/CID file.
        GenerateBinaryFileEd2 = cGlobalValidation.Validate(CorrSCLFName, m_IEDData, m_MCLData, m_ParentForm)
        If GenerateBinaryFileEd2 = False Then
          cApplicationMessageBox.Show(My.Resources.ERROR_DWNL_ABORTED, MessageBoxButtons.OK, MessageBoxIcon.Error)
          ' Exit Try skips conversion but still runs Finally.
          Exit Try
        End If
      End If


      If String.IsNullOrEmpty(CorrSCLFName) = False Then
        m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_GENERATING_MCB)
        GenerateBinaryFileEd2 = CIDLib.cCIDBin.ConvertCIDToBinary(CorrSCLFName, m_MCLData, m_IEDData, BinFileName)
        If GenerateBinaryFileEd2 = False Then
          cApplicationMessageBox.Show(My.Resources.ERROR_DWNL_FILE_PREP_FAILED & " - " & My.Resources.ERROR_DWNL_ABORTED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
      End If
    Catch ex As Exception
      ' Rethrows with the message only; Execute then adds its own fatal-download prefix.
      Throw New Exception(ex.Message)
    Finally
      If IO.File.Exists(tempFile) = True Then
        IO.File.Delete(tempFile)
      End If
      ' Back to the .tmp name created by GetTempFileName. It is deleted whether or not the .CID
      ' file existed.
      tempFile = IO.Path.ChangeExtension(tempFile, ".tmp")
      If IO.File.Exists(tempFile) = True Then
        'Delete the created binary file as it contains interleaved MCL/SCL data
        IO.File.Delete(tempFile)
      End If
      m_ParentForm.ResetStatus()
    End Try
  End Function

End Class

''' <summary>
''' Derived classes must supply Add and Remove, each taking an arbitrary Object.
''' </summary>
Public MustInherit Class cList
  Public MustOverride Sub Add(Item As Object)
  Public MustOverride Sub Remove(Item As Object)
End Class

' Makes sure the device's MCL bank directory holds both an active and an inactive bank file, as an
' asynchronous command. ExecuteAsync picks the first interface that is set, in the order Courier,
' IEC103, FTP. The Courier and IEC103 paths finish True without any check. The FTP path lists the
' bank directory and, for each missing file, uploads a blank bank encoded for the MCL version
' taken from the device's ICD file name. Any exception on that path finishes the command False.
Imports CommunicationsLib.c32cs_dtd150


Public Class cValidateBanks
    Inherits cAsyncCommand

#Region "Public Events"
#End Region

#Region "Private Fields"
    Private mIEDAddress As String
    Private mFTPInstance As SimpleFTP.cFTP = Nothing
    Private mIEC103Instance As cCS103 = Nothing
    Private mCourierInstance As cCourierInstance = Nothing
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Each constructor sets one interface only, which decides the branch ExecuteAsync takes.
    ''' </summary>
    Public Sub New(ByVal CourierInstance As cCourierInstance, ByVal m_IEDAddress As String)
        mCourierInstance = CourierInstance
        mIEDAddress = m_IEDAddress
    End Sub

    Public Sub New(ByVal IEC103Instance As cCS103, ByVal m_IEDAddress As String)
        mIEC103Instance = IEC103Instance
        mIEDAddress = m_IEDAddress
    End Sub

    Public Sub New(ByVal FTPInstance As SimpleFTP.cFTP, ByVal m_IEDAddress As String)
        mFTPInstance = FTPInstance
        mIEDAddress = m_IEDAddress
    End Sub

    Public Overrides Sub ExecuteAsync()
        If mCourierInstance IsNot Nothing Then
            Validate_banks_Courier()
        ElseIf mIEC103Instance IsNot Nothing Then
            Validate_banks_IEC103()
        ElseIf mFTPInstance IsNot Nothing Then
            Validate_banks_FTP()
        Else
            '-- If we are not able to find a valid communication interface for the device, end the command and return.
            Me.CommandFinished(False)
        End If
    End Sub
#End Region

#Region "Public Functions"
#End Region

#Region "Protected Methods"
#End Region

#Region "Protected Functions"
#End Region

#Region "Private Methods"
#End Region

#Region "Private Functions"
    Private Function Validate_banks_Courier() As Boolean
        Me.CommandFinished(True)
    End Function

    Private Function Validate_banks_IEC103() As Boolean
        Me.CommandFinished(True)
    End Function

    Private Function Validate_banks_FTP() As Boolean
        Dim Active_bank_found As Boolean = False
        Dim Inactive_bank_found As Boolean = False
        Try
            mFTPInstance.ChDir_to_MCL_Banks()
            For Each MCB_File As String In mFTPInstance.DirShort("")
                ' Only the listed name is uppercased, so a match needs the resource name to be
                ' written in upper case.
                If String.Equals(MCB_File.ToUpperInvariant, My.Resources.Mx70_ACTIVE_BANK) Then
                    Active_bank_found = True
                ElseIf String.Equals(MCB_File.ToUpperInvariant, My.Resources.Mx70_INACTIVE_BANK) Then
                    Inactive_bank_found = True
                End If
                ' Stops scanning once both banks have been seen.
                If Active_bank_found AndAlso Inactive_bank_found Then Exit For
            Next
            ' The active bank is sent first. An exception there skips the inactive bank and lands
            ' in the catch below.
            If Not Active_bank_found Then Send_blank_MCL_bank(My.Resources.Mx70_ACTIVE_BANK)
            If Not Inactive_bank_found Then Send_blank_MCL_bank(My.Resources.Mx70_INACTIVE_BANK)
        Catch
            ' Exit Function keeps CommandFinished from being called a second time.
            Me.CommandFinished(False)
            Exit Function
        End Try
        Me.CommandFinished(True)
    End Function

    ''' <summary>
    ''' An error finding the ICD file, encoding the blank bank or uploading it is passed on, so
    ''' the validation fails.
    ''' </summary>
    Private Sub Send_blank_MCL_bank(ByVal BankFileName As String)
        Try
            Dim Icd_file As String = mFTPInstance.Find_ICD_File()
            Dim Temp_file As String = IO.Path.GetTempFileName
            Dim MCL_Instance As New MCLLib.cMCB
            Dim MCL_version As MCLLib.cMCL_Version_info = Get_MCL_Ver_from_ICD_File(Icd_file)
            ' The minor version parsed from the ICD name is replaced by the latest minor revision
            ' known for that major version.
            MCL_version.Minor_version = MCL_Instance.LatestMinorRevision(MCL_version.Major_version)
            ' An encoding failure becomes an IOException that carries the library's message, so
            ' the caller's catch reports failure.
            If Not MCL_Instance.EncodeBlankMCB(Temp_file, MCL_version) Then Throw New IO.IOException(MCL_Instance.ErrorMessage)
            mFTPInstance.PutFile(Temp_file, BankFileName, False)
            System.IO.File.Delete(Temp_file)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the version between the last lowercase "v" and ".ICD", checked case-insensitively. For
    ''' example, "Devv10p3.icd" gives "10p3", split at "p" into major "10" and minor 3. A name with
    ''' no "v" returns a default version. A name without "p" throws, which fails the validation.
    ''' </summary>
    Private Function Get_MCL_Ver_from_ICD_File(ByVal ICDFile As String) As MCLLib.cMCL_Version_info
        Dim Version As New MCLLib.cMCL_Version_info
        If ICDFile.Contains("v") Then
            Dim VerIndex As Integer = ICDFile.LastIndexOf("v")
            Dim VerEndIndex As Integer = ICDFile.ToUpperInvariant.IndexOf(".ICD")
            Dim Ver_Release As String = ICDFile.Substring(VerIndex + 1, VerEndIndex - VerIndex - 1)
            Dim Splitver As String() = Ver_Release.Split("p"c)
            Version.Major_version = CType(Splitver(0), MCLLib.MCL_Version)
            Version.Minor_version = CByte(Splitver(1))
        End If
        Return Version
    End Function
#End Region

End Class

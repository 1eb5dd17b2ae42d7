' A Windows Forms dialog that collects a device password and, when a username is required, a
' username, while showing device details and login history supplied by event arguments. Each
' constructor copies its event data into the controls and private-set properties. It then runs
' ChangeLanguage, UpdateVisibility and SetControlsVisibility in that order, because the texts and
' visibility they choose depend on the values set just before. While the user types, key-press and
' text-changed handlers limit both fields to printable ASCII from code 33 to 122, or to letters
' only, and enable OK only when the required fields are non-empty. After the dialog, callers read
' the results from CurrentUsername and Password.
Partial Public Class DeviceAuthenticationDialog

#Region "Properties"
    Private m_CurrentUsername As String
    Private m_Password As String
    ''' <summary>
    ''' Holds values of CommunicationStatusTypes.eCsAuthenticationMode stored as an Integer;
    ''' eCsAuthenticationModeNoValue means no login history is shown and the default-password check
    ''' on OK is skipped.
    ''' </summary>
    Private m_AuthenticationMode As Integer
    Private m_FailedLoginCnt As Integer
    Private m_LastSuccessfulLogin As String
    Private m_LastFailedLogin As String
    Private m_DefaultPasswordAllowed As Boolean
    ''' <summary>
    ''' Read directly by ChangeLanguage to pick the signing-keys warning text, so it must be
    ''' assigned before ChangeLanguage runs.
    ''' </summary>
    Private mSignatureKeysSupport As Integer
    Private m_ConfigDisabled As Boolean

    Public Property CurrentUsername As String
        Get
            Return m_CurrentUsername
        End Get
        Private Set(ByVal value As String)
            m_CurrentUsername = value
        End Set
    End Property
    Public Property Password As String
        Get
            Return m_Password
        End Get
        Private Set(ByVal value As String)
            m_Password = value
        End Set
    End Property
    Public Property AuthenticationMode As Integer
        Get
            Return m_AuthenticationMode
        End Get
        Private Set(ByVal value As Integer)
            m_AuthenticationMode = value
        End Set
    End Property
    Public Property FailedLoginCnt As Integer
        Get
            Return m_FailedLoginCnt
        End Get
        Private Set(ByVal value As Integer)
            m_FailedLoginCnt = value
        End Set
    End Property
    Public Property LastSuccessfulLogin As String
        Get
            Return m_LastSuccessfulLogin
        End Get
        Private Set(ByVal value As String)
            m_LastSuccessfulLogin = value
        End Set
    End Property
    Public Property LastFailedLogin As String
        Get
            Return m_LastFailedLogin
        End Get
        Private Set(ByVal value As String)
            m_LastFailedLogin = value
        End Set
    End Property
    Public Property DefaultPasswordAllowed As Boolean
        Get
            Return m_DefaultPasswordAllowed
        End Get
        Private Set(ByVal value As Boolean)
            m_DefaultPasswordAllowed = value
        End Set
    End Property
    Public Property SignatureKeysSupport As Integer
        Get
            Return mSignatureKeysSupport
        End Get
        Private Set(ByVal value As Integer)
            mSignatureKeysSupport = value
        End Set
    End Property
    Public Property ConfigDisabled As Boolean
        Get
            Return m_ConfigDisabled
        End Get
        Private Set(ByVal value As Boolean)
            m_ConfigDisabled = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the combo box's selection directly; -1 means no item is selected.
    ''' </summary>
    Public Property SelectedUserIndex As Integer
        Get
            Return mUsernameComboBox.SelectedIndex
        End Get
        Private Set(ByVal value As Integer)
            mUsernameComboBox.SelectedIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Sets the combo box's own MaxLength, which limits typed text but not the items added to the
    ''' list.
    ''' </summary>
    Public Property MaxUsernameLenght As Integer
        Get
            Return mUsernameComboBox.MaxLength
        End Get
        Private Set(ByVal value As Integer)
            mUsernameComboBox.MaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' When True, both fields accept letters only; when False, any character from ASCII 33 to 122
    ''' is accepted.
    ''' </summary>
    Private Property AllowOnlyASCIIAlphaCharacters As Boolean
    ''' <summary>
    ''' Each key that is present makes its caption and value labels visible and fills the value; an
    ''' absent key leaves those labels in their designer state. Passing Nothing throws on
    ''' ContainsKey.
    ''' </summary>
    Private WriteOnly Property DeviceInformation As Dictionary(Of String, String)
        Set(value As Dictionary(Of String, String))
            If value.ContainsKey("typeValue") Then
                mTypeLabel.Visible = True
                mTypeValueLabel.Visible = True
                Me.Type = value.Item("typeValue")
            End If

            If value.ContainsKey("modelValue") Then
                mModelLabel.Visible = True
                mModelValueLabel.Visible = True
                Me.Model = value.Item("modelValue")
            End If

            If value.ContainsKey("plantReferenceValue") Then
                mPlantReferenceLabel.Visible = True
                mPlantReferenceValueLabel.Visible = True
                Me.PlantReference = value.Item("plantReferenceValue")
            End If

            If value.ContainsKey("descriptionValue") Then
                mDescriptionLabel.Visible = True
                mDescriptionValueLabel.Visible = True
                Me.Description = value.Item("descriptionValue")
            End If

            If value.ContainsKey("serialNumberValue") Then
                mSerialNumberLabel.Visible = True
                mSerialNumberValueLabel.Visible = True
                Me.SerialNumber = value.Item("serialNumberValue")
            End If

            If value.ContainsKey("softwareReferenceValue") Then
                mSoftwareReferenceLabel.Visible = True
                mSoftwareReferenceValueLabel.Visible = True
                Me.SoftwareReference = value.Item("softwareReferenceValue")
            End If

            ' The banner is the only entry hidden when absent. Routing through DeviceBanner also
            ' hides it when the key is present with an empty value.
            If value.ContainsKey("deviceBannerValue") Then
                mDeviceBannerLabel.Visible = True
                mDeviceBannerValueLabel.Visible = True
                Me.DeviceBanner = value.Item("deviceBannerValue")
            Else
                Me.DeviceBanner = String.Empty
            End If

            If value.ContainsKey("fNumberValue") Then
                mFNumberLabel.Visible = True
                mFNumberValueLabel.Visible = True
                Me.FNumber = value.Item("fNumberValue")
            End If
        End Set

    End Property

    Private WriteOnly Property MaxPasswordLength As Integer
        Set(value As Integer)
            mPasswordBox.MaxLength = value
        End Set
    End Property
    Private WriteOnly Property Type As String
        Set(value As String)
            mTypeValueLabel.Text = value
        End Set
    End Property
    Private WriteOnly Property Model As String
        Set(value As String)
            mModelValueLabel.Text = value
        End Set
    End Property
    Private WriteOnly Property Description As String
        Set(value As String)
            mDescriptionValueLabel.Text = value
        End Set
    End Property
    Private WriteOnly Property PlantReference As String
        Set(value As String)
            mPlantReferenceValueLabel.Text = value
        End Set
    End Property
    Private WriteOnly Property SerialNumber As String
        Set(value As String)
            mSerialNumberValueLabel.Text = value
        End Set
    End Property
    Private WriteOnly Property SoftwareReference As String
        Set(value As String)
            mSoftwareReferenceValueLabel.Text = value
        End Set
    End Property
    ''' <summary>
    ''' A null or empty banner hides both labels, so stale banner text from an earlier call is never
    ''' shown.
    ''' </summary>
    Private WriteOnly Property DeviceBanner As String
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                mDeviceBannerLabel.Visible = False
                mDeviceBannerValueLabel.Visible = False
            Else
                mDeviceBannerLabel.Visible = True
                mDeviceBannerValueLabel.Visible = True
                mDeviceBannerValueLabel.Text = value
            End If
        End Set
    End Property
    Private WriteOnly Property FNumber As String
        Set(value As String)
            mFNumberValueLabel.Text = value
        End Set
    End Property
    ''' <summary>
    ''' A null or empty warning hides the label; any other text shows it.
    ''' </summary>
    Private WriteOnly Property PasswordWarning As String
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                mWarningLabel.Visible = False
            Else
                mWarningLabel.Visible = True
                mWarningLabel.Text = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Clearing first means a second assignment replaces the list instead of appending duplicates.
    ''' </summary>
    Private WriteOnly Property AvailableUsernames As String()
        Set(value As String())
            mUsernameComboBox.Items.Clear() 'To clear previous user data
            mUsernameComboBox.Items.AddRange(value)
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the Username appears in the UI (This causes a change to usage of the Dialog)
    ''' </summary>
    ''' <remarks></remarks>
    Private isUsernameRequired As Boolean = False

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Password-only mode: isUsernameRequired stays False, so the username controls are hidden. The
    ''' authentication mode is fixed at NoValue, so UpdateVisibility hides all login-history fields.
    ''' </summary>
    Public Sub New(allowOnlyASCIIAlphaCharacters As Boolean, passwordWarning As String, eventArgs As PasswordEventArgs)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.MaxPasswordLength = eventArgs.MaxPasswordLength
        Me.DeviceInformation = eventArgs.DeviceData
        Me.PasswordWarning = passwordWarning
        Me.AllowOnlyASCIIAlphaCharacters = allowOnlyASCIIAlphaCharacters
        ' These defaults make UpdateVisibility take its hide-everything branch and make the
        ' OK-click default-password check always false.
        AuthenticationMode = CommunicationStatusTypes.eCsAuthenticationMode.eCsAuthenticationModeNoValue
        FailedLoginCnt = 0
        LastSuccessfulLogin = ""
        LastFailedLogin = ""
        DefaultPasswordAllowed = True
        SignatureKeysSupport = CyberSecuritySignatureKeysSupportType.SkNoKeys

        ' Add any initialization after the InitializeComponent() call.
        ChangeLanguage()

        ' Runs after the fields above are set, because it branches on AuthenticationMode and the
        ' login values.
        UpdateVisibility()

        SetControlsVisibility(isUsernameRequired)
    End Sub

    ''' <summary>
    ''' Username-and-password mode; isUsernameRequired is set before ChangeLanguage so the
    ''' login-information title and prompt are chosen.
    ''' </summary>
    Public Sub New(passwordWarning As String, eventArgs As UsernameAndPasswordEventArgs)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        isUsernameRequired = True
        Me.AvailableUsernames = eventArgs.AvailableUsernames
        Me.MaxPasswordLength = eventArgs.MaxPasswordLength
        Me.DeviceInformation = eventArgs.DeviceData
        Me.AllowOnlyASCIIAlphaCharacters = False
        ' The index is set before the warning, so a selection-change handler clearing the warning
        ' cannot erase the text assigned on the next line.
        Me.SelectedUserIndex = eventArgs.UserIndex
        Me.PasswordWarning = passwordWarning
        AuthenticationMode = CommunicationStatusTypes.eCsAuthenticationMode.eCsAuthenticationModeNoValue
        FailedLoginCnt = 0
        LastSuccessfulLogin = ""
        LastFailedLogin = ""
        DefaultPasswordAllowed = True
        SignatureKeysSupport = CyberSecuritySignatureKeysSupportType.SkNoKeys

        ' Add any initialization after the InitializeComponent() call.
        ChangeLanguage()
        UpdateVisibility()
        SetControlsVisibility(isUsernameRequired)
    End Sub

    ''' <summary>
    ''' Extended mode: the username can be typed as well as chosen, and the login history, config
    ''' flag, default-password rule and signing-key support come from the event data.
    ''' </summary>
    Public Sub New(passwordWarning As String, ByVal eventArgs As UsernameAndPasswordCSEd3EventArgs)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        isUsernameRequired = True
        Me.AvailableUsernames = eventArgs.AvailableUsernames
        Me.MaxPasswordLength = eventArgs.MaxPasswordLength
        Me.DeviceInformation = eventArgs.DeviceData
        Me.AllowOnlyASCIIAlphaCharacters = False
        Me.PasswordWarning = passwordWarning

        ' Applied before the current username is added, so only typing is limited by it, not the
        ' list entry itself.
        Me.MaxUsernameLenght = eventArgs.MaxUsernameLenght

        ' Adds the device's current username to the list when it is missing, so it can be shown as
        ' the combo text. An empty name is never added.
        If (Not mUsernameComboBox.Items.Contains(eventArgs.CurrentUsername) AndAlso Not String.IsNullOrEmpty(eventArgs.CurrentUsername)) Then mUsernameComboBox.Items.Add(eventArgs.CurrentUsername)

        ' The selection handler is detached around programmatic text changes so that filling in
        ' the current username does not clear the password warning set above.
        RemoveHandler mUsernameComboBox.SelectedIndexChanged, AddressOf Me.mUsernameComboBox_SelectedIndexChanged
        Me.CurrentUsername = eventArgs.CurrentUsername
        Me.mUsernameComboBox.Text = CurrentUsername
        AddHandler mUsernameComboBox.SelectedIndexChanged, AddressOf Me.mUsernameComboBox_SelectedIndexChanged

        ' The username key and text handlers are attached only in this constructor, so the other
        ' modes do no username validation of their own.
        AddHandler mUsernameComboBox.KeyPress, AddressOf OnUsernameComboBoxKeyPress
        AddHandler mUsernameComboBox.TextChanged, AddressOf OnUsernameComboBoxTextChanged

        ' With no current username, the first list entry is preselected. For example, with items
        ' {"A","B"} and empty text, "A" becomes selected, again without clearing the warning.
        If String.IsNullOrEmpty(mUsernameComboBox.Text) AndAlso mUsernameComboBox.Items.Count > 0 Then
            RemoveHandler mUsernameComboBox.SelectedIndexChanged, AddressOf Me.mUsernameComboBox_SelectedIndexChanged
            mUsernameComboBox.SelectedItem = mUsernameComboBox.Items(0)
            AddHandler mUsernameComboBox.SelectedIndexChanged, AddressOf Me.mUsernameComboBox_SelectedIndexChanged
        End If

        ' These overwrite the NoValue and default values, so UpdateVisibility can show the history
        ' and the OK check can apply.
        Me.AuthenticationMode = eventArgs.AuthenticationMode
        Me.FailedLoginCnt = eventArgs.FailedLoginCnt
        Me.LastSuccessfulLogin = eventArgs.LastSuccessfulLogin
        Me.LastFailedLogin = eventArgs.LastFailedLogin
        Me.ConfigDisabled = eventArgs.ConfigDisabled
        Me.DefaultPasswordAllowed = eventArgs.DefaultPasswordAllowed
        Me.SignatureKeysSupport = eventArgs.SignatureKeysSupport

        ' Add any initialization after the InitializeComponent() call.
        ChangeLanguage()
        UpdateVisibility()
        SetControlsVisibility(isUsernameRequired)
        ' DropDown style makes the combo editable, which is what lets the key-press and
        ' text-changed handlers attached above see typed usernames.
        ChangeComboBoxDropDownStyle()
    End Sub

#End Region

#Region "events handling"
    ''' <summary>
    ''' Stores the box text as the result. OK is only enabled while that text is non-empty.
    ''' </summary>
    Private Sub OnOkButtonClick(sender As Object, e As EventArgs)
        Password = mPasswordBox.Text
        ' If user click "Ok" button, save the password and close form
        Me.Close()
    End Sub
    ''' <summary>
    ''' Setting Nothing distinguishes cancel from any text the password box can hold.
    ''' </summary>
    Private Sub OnCancelButtonClick(sender As Object, e As EventArgs)
        ' If user click "Cancel" button, don't save the password and close form
        Password = Nothing
        ' Close the form.
        Me.Close()
    End Sub
#End Region

#Region "privates methods"
    ''' <summary>
    ''' With a known authentication mode, each history field is shown only when it has a value. The
    ''' failed-login count is converted from an Integer, so its text is never empty and it is always
    ''' shown, even for 0.
    ''' </summary>
    Private Sub UpdateVisibility()
        ' Set visibility of multiple controllers
        If Not AuthenticationMode = CommunicationStatusTypes.eCsAuthenticationMode.eCsAuthenticationModeNoValue Then
            mFailedLoginCntValue.Text = FailedLoginCnt
            Dim visible As Boolean = Not String.IsNullOrEmpty(mFailedLoginCntValue.Text)
            mFailedLoginCntValue.Visible = visible
            mFailedLoginCntLabel.Visible = visible

            ' Each history date is shown with its caption only when non-empty. For example,
            ' LastFailedLogin = "" hides both the failed-login labels.
            visible = Not String.IsNullOrEmpty(LastFailedLogin)
            mLastFailedLoginValue.Text = LastFailedLogin
            mLastFailedLoginValue.Visible = visible
            mLastFailedLoginLabel.Visible = visible

            visible = Not String.IsNullOrEmpty(LastSuccessfulLogin)
            mLastSuccessfulLoginValue.Text = LastSuccessfulLogin
            mLastSuccessfulLoginValue.Visible = visible
            mLastSuccessfulLoginLabel.Visible = visible

            ' The signing-keys warning is shown for any support level other than full signature
            ' support; its text was chosen earlier by ChangeLanguage.
            visible = Not (SignatureKeysSupport = CyberSecuritySignatureKeysSupportType.SkFullSignatureSupport)
            mSignatureKeysSupportLabel.Visible = visible

        Else
            ' Without an authentication mode, every history and signing-key control is hidden
            ' regardless of the stored values.
            mLastFailedLoginValue.Visible = False
            mLastFailedLoginLabel.Visible = False
            mLastSuccessfulLoginValue.Visible = False
            mLastSuccessfulLoginLabel.Visible = False
            mFailedLoginCntValue.Visible = False
            mFailedLoginCntLabel.Visible = False
            mSignatureKeysSupportLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the username caption and combo box together.
    ''' </summary>
    Private Sub SetControlsVisibility(ByVal isUsernameRequired As Boolean)
        mUsernameLabel.Visible = isUsernameRequired
        mUsernameComboBox.Visible = isUsernameRequired
    End Sub

    ''' <summary>
    ''' Fills all captions from resources. Title, caption and prompt depend on isUsernameRequired,
    ''' so it must run after that flag is set.
    ''' </summary>
    Private Sub ChangeLanguage()
        ' Set text of multiple controllers
        mPasswordLabel.Text = My.Resources.Password + " :"
        mUsernameLabel.Text = My.Resources.Username + " :"
        mButtonCancel.Text = My.Resources.Cancel
        mButtonOK.Text = My.Resources.OK

        If isUsernameRequired Then
            Me.Text = My.Resources.DeviceLoginInformation
            mTitleLabel.Text = My.Resources.EnterDeviceLoginInformation
            mInfoLabel.Text = My.Resources.PleaseChooseUsernameAndTypePasswordForDevice
        Else
            Me.Text = My.Resources.DevicePassword
            mTitleLabel.Text = My.Resources.EnterDevicePassword
            mInfoLabel.Text = My.Resources.PleaseTypeThePasswordForDevice
        End If

        ' Set text of multiple controllers
        mTypeLabel.Text = My.Resources.Type
        mModelLabel.Text = My.Resources.Model
        mDescriptionLabel.Text = My.Resources.Description
        mPlantReferenceLabel.Text = My.Resources.PlantReference
        mSerialNumberLabel.Text = My.Resources.SerialNumber
        mSoftwareReferenceLabel.Text = My.Resources.SoftwareReference
        mDeviceBannerLabel.Text = My.Resources.DeviceBanner
        mFNumberLabel.Text = My.Resources.FNumber
        mLastSuccessfulLoginLabel.Text = My.Resources.LastSuccessfulLogin
        mLastFailedLoginLabel.Text = My.Resources.LastUnsuccessfulLogin
        mFailedLoginCntLabel.Text = My.Resources.UnsuccessfulLoginCounter


        ' No keys and development keys each get a warning text. Any other value, including full
        ' support, gets an empty string, and UpdateVisibility hides the label for full support.
        If mSignatureKeysSupport = CyberSecuritySignatureKeysSupportType.SkNoKeys Then
            mSignatureKeysSupportLabel.Text = My.Resources.NoSigningKeysWarning
        ElseIf mSignatureKeysSupport = CyberSecuritySignatureKeysSupportType.SkDevelopmentKeysSupport Then
            mSignatureKeysSupportLabel.Text = My.Resources.DevelopmentKeysWarning
        Else
            mSignatureKeysSupportLabel.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' OK starts disabled because the password box is empty when the dialog first appears; the
    ''' text-changed handlers re-enable it.
    ''' </summary>
    Private Sub OnDevicePasswordDialogShown(sender As Object, e As EventArgs)
        ' Disable ok button
        mButtonOK.Enabled = False
        ' Set focus to password box, so it is focused in first shown
        mPasswordBox.Focus()
    End Sub

    ''' <summary>
    ''' Catches text that bypasses the key-press filter, such as pasted text. Invalid text is rolled
    ''' back to the last accepted Password, and then the OK button state is recomputed.
    ''' </summary>
    Private Sub OnPasswordBoxTextChanged(sender As Object, e As EventArgs) Handles mPasswordBox.TextChanged
        errorProvider.Clear()

        Dim reverPassword As Boolean = False

        ' Letter-only mode stops at the first character that is either not a letter or outside
        ' ASCII 33 to 122. For example, "abc1" fails on '1'.
        If AllowOnlyASCIIAlphaCharacters Then
            For Each toCheck As Char In mPasswordBox.Text.ToCharArray
                If Not Char.IsLetter(toCheck) OrElse Not IsCyberSecurityASCIIValidChar(toCheck) Then
                    reverPassword = True
                    errorProvider.SetError(mPasswordBox, My.Resources.PasswordsCharactersAreLimitedToLetters)
                    Exit For
                End If
            Next
        Else
            ' Otherwise the whole string must round-trip through ASCII and stay within codes 33 to
            ' 122. For example, "pass word" fails on the space (32).
            If Not IsASCIIValidString(mPasswordBox.Text) Then
                reverPassword = True
                errorProvider.SetError(mPasswordBox, My.Resources.PasswordsCharactersAreLimitedTo + ": " + My.Resources.SpecialCharactersNotTranslatable)
            End If
        End If

        ' Rolls the box back to the stored Password before that value is refreshed, so the refresh
        ' below stores the restored text, not the rejected paste.
        If reverPassword = True Then RevertPasswordValue()

        ' Keeps Password as the last accepted text; RevertPasswordValue depends on this copy.
        Me.Password = mPasswordBox.Text

        ' AndAlso binds tighter than OrElse, so OK is disabled when the password is empty, or when
        ' a username is required and the username is empty.
        If mPasswordBox.Text.Length = 0 OrElse isUsernameRequired AndAlso mUsernameComboBox.Text.Length = 0 Then
            ' If the password box is empty disable the ok button
            mButtonOK.Enabled = False
        Else
            ' Otherwise, enable it
            mButtonOK.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Rejects invalid typed characters before they reach the box by setting Handled, and shows the
    ''' matching error.
    ''' </summary>
    Private Sub OnPasswordBoxKeyPress(sender As Object, e As KeyPressEventArgs) Handles mPasswordBox.KeyPress
        ' Control characters such as Backspace and Ctrl+V pass through unchecked; any pasted text
        ' is then checked by OnPasswordBoxTextChanged.
        If Char.IsControl(e.KeyChar) Then
            Exit Sub
        End If

        errorProvider.Clear()

        If AllowOnlyASCIIAlphaCharacters Then
            If Not Char.IsLetter(e.KeyChar) OrElse Not IsCyberSecurityASCIIValidChar(e.KeyChar) Then
                e.Handled = True
                errorProvider.SetError(mPasswordBox, My.Resources.PasswordsCharactersAreLimitedToLetters)
            End If
        Else
            ' If the current key is not valid ignore it
            If Not IsCyberSecurityASCIIValidChar(e.KeyChar) Then
                e.Handled = True
                errorProvider.SetError(mPasswordBox, My.Resources.PasswordsCharactersAreLimitedTo + ": " + My.Resources.SpecialCharactersNotTranslatable)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the last accepted password and puts the caret at its end so typing continues
    ''' naturally.
    ''' </summary>
    Private Sub RevertPasswordValue()
        ' The handler is detached while the text is reset; otherwise setting Text would re-enter
        ' the validation handler.
        RemoveHandler mPasswordBox.TextChanged, AddressOf OnPasswordBoxTextChanged
        mPasswordBox.Text = Me.Password
        AddHandler mPasswordBox.TextChanged, AddressOf OnPasswordBoxTextChanged

        mPasswordBox.SelectionStart = mPasswordBox.Text.Length
    End Sub

    ''' <summary>
    ''' Returns True only when every character is ASCII in the range 33 to 122 inclusive. An empty
    ''' string passes, because both checks find nothing to reject.
    ''' </summary>
    Private Function IsASCIIValidString(toCheck As String) As Boolean
        'text validity is checked by converting the text from Unicode to ASCII and then back the
        'resulting text would be the same on all the special symbols

        Dim ASCIIByteArray As Byte() = System.Text.Encoding.ASCII.GetBytes(toCheck)
        ' Encoding.ASCII replaces non-ASCII characters with '?', so the round trip changes them.
        ' For example, "é" becomes "?" and the comparison fails.
        Dim ASCIIText As String = System.Text.Encoding.ASCII.GetString(ASCIIByteArray)
        If Not String.Equals(toCheck, ASCIIText) Then Return False

        'last test is done to raw ASCII values to check if specifica present authorized values are present
        For Each toCheckChar As Byte In ASCIIByteArray
            ' This excludes space and control codes below 33, and '{', '|', '}', '~' and DEL above
            ' 122. For example, "a{" fails on 123.
            If toCheckChar < 33 OrElse 122 < toCheckChar Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Changing the chosen user clears any warning shown for the previous one.
    ''' </summary>
    Private Sub mUsernameComboBox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        Me.PasswordWarning = String.Empty
    End Sub

    ''' <summary>
    ''' Called last in the extended constructor so the editable style applies after all items and
    ''' text are set.
    ''' </summary>
    Private Sub ChangeComboBoxDropDownStyle()
        mUsernameComboBox.DropDownStyle = ComboBoxStyle.DropDown
    End Sub

    ''' <summary>
    ''' Validates the right-trimmed username text. Unlike the password, invalid text is not rolled
    ''' back to a previous value; the field is cleared.
    ''' </summary>
    Private Sub OnUsernameComboBoxTextChanged(sender As Object, e As EventArgs)
        errorProvider.Clear()

        Dim reverNonValidUsername As Boolean = False

        If AllowOnlyASCIIAlphaCharacters Then

            ' Trailing whitespace is dropped before checking, so "bob " is accepted and stored as
            ' "bob".
            For Each tocheck As Char In mUsernameComboBox.Text.TrimEnd.ToCharArray
                If Not Char.IsLetter(tocheck) OrElse Not IsCyberSecurityASCIIValidChar(tocheck) Then
                    reverNonValidUsername = True
                    ' Clearing CurrentUsername before the revert makes RevertUsernameValue empty
                    ' the combo text. For example, pasting "é" into "ab" leaves an empty field.
                    CurrentUsername = ""
                    errorProvider.SetError(mUsernameComboBox, My.Resources.UsernamesCharactersAreLimitedToLetters)
                    Exit For
                End If
            Next
        Else
            If Not IsASCIIValidString(mUsernameComboBox.Text.TrimEnd) Then
                reverNonValidUsername = True
                CurrentUsername = ""
                errorProvider.SetError(mUsernameComboBox, My.Resources.UsernamesCharactersAreLimitedTo + ": " + My.Resources.SpecialCharactersNotTranslatable)
            End If
        End If

        If reverNonValidUsername = True Then RevertUsernameValue()

        ' Stores the trimmed text; after a revert this is the empty string.
        CurrentUsername = mUsernameComboBox.Text.TrimEnd

        ' Uses the untrimmed combo text, so a username of only spaces still enables OK while
        ' CurrentUsername is empty.
        If mPasswordBox.Text.Length = 0 OrElse isUsernameRequired AndAlso mUsernameComboBox.Text.Length = 0 Then
            ' If the password box is empty disable the ok button
            mButtonOK.Enabled = False
        Else
            ' Otherwise, enable it
            mButtonOK.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Same per-key filter as the password box, with username-specific error texts.
    ''' </summary>
    Private Sub OnUsernameComboBoxKeyPress(sender As Object, e As KeyPressEventArgs)
        If Char.IsControl(e.KeyChar) Then
            Exit Sub
        End If

        errorProvider.Clear()

        If AllowOnlyASCIIAlphaCharacters Then
            If Not Char.IsLetter(e.KeyChar) OrElse Not IsCyberSecurityASCIIValidChar(e.KeyChar) Then
                e.Handled = True
                errorProvider.SetError(mUsernameComboBox, My.Resources.UsernamesCharactersAreLimitedToLetters)
            End If
        Else
            ' If the current key is not valid ignore it
            If Not IsCyberSecurityASCIIValidChar(e.KeyChar) Then
                e.Handled = True
                errorProvider.SetError(mUsernameComboBox, My.Resources.UsernamesCharactersAreLimitedTo + ": " + My.Resources.SpecialCharactersNotTranslatable)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes CurrentUsername back into the combo with the text handler detached to avoid
    ''' re-entering validation, then moves the caret to the end.
    ''' </summary>
    Private Sub RevertUsernameValue()
        RemoveHandler mUsernameComboBox.TextChanged, AddressOf OnUsernameComboBoxTextChanged
        mUsernameComboBox.Text = Me.CurrentUsername
        AddHandler mUsernameComboBox.TextChanged, AddressOf OnUsernameComboBoxTextChanged

        mUsernameComboBox.SelectionStart = mUsernameComboBox.Text.Length
    End Sub

    ''' <summary>
    ''' Single-character form of the same check, shared so that other code can use it. Returns True
    ''' only for characters from ASCII 33 to 122. For example, 'z' (122) passes and '{' (123) fails.
    ''' </summary>
    Public Shared Function IsCyberSecurityASCIIValidChar(toCheck As Char) As Boolean
        Dim ASCIIByteArray As Byte() = System.Text.Encoding.ASCII.GetBytes(toCheck.ToString)
        Dim ASCIIText As String = System.Text.Encoding.ASCII.GetString(ASCIIByteArray)
        If Not String.Equals(toCheck.ToString, ASCIIText) Then Return False

        For Each ToCheckChar As Byte In ASCIIByteArray
            If ToCheckChar < 33 Or 122 < ToCheckChar Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Shows the warning and blocks closing only when all four tests hold. The authentication mode
    ''' must be known. Default passwords must not be allowed. CurrentUsername must exactly match one
    ''' of defaultUsernames, case-sensitively. The trimmed password must compare equal to the fixed
    ''' literal.
    ''' </summary>
    Private Sub mButtonOK_Click(sender As Object, e As EventArgs) Handles mButtonOK.Click
        ' If authentication level is admin (0), then CurrentUsername value will be empty, therefore this if won't be entered
        If Not Me.AuthenticationMode = CommunicationStatusTypes.eCsAuthenticationMode.eCsAuthenticationModeNoValue AndAlso
            Not Me.DefaultPasswordAllowed AndAlso
            Me.defaultUsernames.FindIndex(Function(n) n.Equals(Me.CurrentUsername)) >= 0 AndAlso
            String.Compare(mPasswordBox.Text.Trim(), "AAAA") = 0 Then

            ' The warning joins the default-password message with the advice line chosen by
            ' ConfigDisabled, separated by a line break.
            mWarningLabel.Visible = True
            Dim defaultPasswordWarning As String = My.Resources.DefaultPasswordIsNotAllowed
            Dim changePasswordWarning As String
            If Me.ConfigDisabled Then
                changePasswordWarning = My.Resources.ChangePasswordUsingCAETool
            Else
                changePasswordWarning = My.Resources.ChangePasswordUsingStudio
            End If
            mWarningLabel.Text = defaultPasswordWarning & Environment.NewLine & changePasswordWarning
            ' Asks the FormClosing handler to cancel the close that follows this click.
            preventClosingForm = True
        End If
    End Sub

    ''' <summary>
    ''' One-shot flag set by the OK check and consumed by FormClosing.
    ''' </summary>
    Dim preventClosingForm As Boolean = False
    ''' <summary>
    ''' The user names the default-password check applies to; matching uses String.Equals, so it is
    ''' case-sensitive.
    ''' </summary>
    Private defaultUsernames As New List(Of String)({"DefaultEngineer", "DefaultOperator", "DefaultViewer"})

    ''' <summary>
    ''' Cancels exactly one close attempt after a rejected default password. The flag is reset so
    ''' the next close, for example Cancel, goes through.
    ''' </summary>
    Private Sub DeviceAuthenticationDialog_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If preventClosingForm Then
            e.Cancel = True
            preventClosingForm = False
        End If
    End Sub

#End Region

End Class

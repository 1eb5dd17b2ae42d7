Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The library's strings and images (Resources.resx).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CommunicationsLib.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property Application() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Application", Culture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Cancel() As String
            Get
                Return ResourceManager.GetString("Cancel", Culture)
            End Get
        End Property

        Friend ReadOnly Property CannotLogInToTheDevice() As String
            Get
                Return ResourceManager.GetString("CannotLogInToTheDevice", Culture)
            End Get
        End Property

        Friend ReadOnly Property ChangePasswordUsingCAETool() As String
            Get
                Return ResourceManager.GetString("ChangePasswordUsingCAETool", Culture)
            End Get
        End Property

        Friend ReadOnly Property ChangePasswordUsingStudio() As String
            Get
                Return ResourceManager.GetString("ChangePasswordUsingStudio", Culture)
            End Get
        End Property

        Friend ReadOnly Property CheckingIED() As String
            Get
                Return ResourceManager.GetString("CheckingIED", Culture)
            End Get
        End Property

        Friend ReadOnly Property DefaultPasswordIsNotAllowed() As String
            Get
                Return ResourceManager.GetString("DefaultPasswordIsNotAllowed", Culture)
            End Get
        End Property

        Friend ReadOnly Property Description() As String
            Get
                Return ResourceManager.GetString("Description", Culture)
            End Get
        End Property

        Friend ReadOnly Property DevelopmentKeysWarning() As String
            Get
                Return ResourceManager.GetString("DevelopmentKeysWarning", Culture)
            End Get
        End Property

        Friend ReadOnly Property DeviceBanner() As String
            Get
                Return ResourceManager.GetString("DeviceBanner", Culture)
            End Get
        End Property

        Friend ReadOnly Property DeviceLoginInformation() As String
            Get
                Return ResourceManager.GetString("DeviceLoginInformation", Culture)
            End Get
        End Property

        Friend ReadOnly Property DevicePassword() As String
            Get
                Return ResourceManager.GetString("DevicePassword", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_BANK_DETAILS_FAIL() As String
            Get
                Return ResourceManager.GetString("ERROR_BANK_DETAILS_FAIL", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_BANK_TITLE() As String
            Get
                Return ResourceManager.GetString("ERROR_BANK_TITLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_CANNOT_CREATE_COURIER_INSTANCE() As String
            Get
                Return ResourceManager.GetString("ERROR_CANNOT_CREATE_COURIER_INSTANCE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_CANNOT_CREATE_VDEW_INSTANCE() As String
            Get
                Return ResourceManager.GetString("ERROR_CANNOT_CREATE_VDEW_INSTANCE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_CONFIGURATION_FAILED() As String
            Get
                Return ResourceManager.GetString("ERROR_CONFIGURATION_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DEV_NOT_READY() As String
            Get
                Return ResourceManager.GetString("ERROR_DEV_NOT_READY", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DOWNLOAD_FAILED() As String
            Get
                Return ResourceManager.GetString("ERROR_DOWNLOAD_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DOWNLOAD_FAILURE() As String
            Get
                Return ResourceManager.GetString("ERROR_DOWNLOAD_FAILURE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DOWNLOAD_TITLE() As String
            Get
                Return ResourceManager.GetString("ERROR_DOWNLOAD_TITLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FAILED_COMMS_INITIALISATION() As String
            Get
                Return ResourceManager.GetString("ERROR_FAILED_COMMS_INITIALISATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FAILED_DEVICE_NOT_IEC61850() As String
            Get
                Return ResourceManager.GetString("ERROR_FAILED_DEVICE_NOT_IEC61850", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_IED_NOT_SUPPORTED() As String
            Get
                Return ResourceManager.GetString("ERROR_IED_NOT_SUPPORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_IGNORE_ETHERNET_SETTINGS() As String
            Get
                Return ResourceManager.GetString("ERROR_IGNORE_ETHERNET_SETTINGS", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_NOTIFY_PASSWORD_REJECTED() As String
            Get
                Return ResourceManager.GetString("ERROR_NOTIFY_PASSWORD_REJECTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_NO_DEVICE_CONNECTION() As String
            Get
                Return ResourceManager.GetString("ERROR_NO_DEVICE_CONNECTION", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_NO_RESPONSE() As String
            Get
                Return ResourceManager.GetString("ERROR_NO_RESPONSE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SWITCH_BANK_TITLE() As String
            Get
                Return ResourceManager.GetString("ERROR_SWITCH_BANK_TITLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_TRANSFER_TO_INCOMPATIBLE_DEVICE() As String
            Get
                Return ResourceManager.GetString("ERROR_TRANSFER_TO_INCOMPATIBLE_DEVICE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_UNABLE_TO_SWITCH_BANKS() As String
            Get
                Return ResourceManager.GetString("ERROR_UNABLE_TO_SWITCH_BANKS", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_UPLOAD_FAILED() As String
            Get
                Return ResourceManager.GetString("ERROR_UPLOAD_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_UPLOAD_FAILURE() As String
            Get
                Return ResourceManager.GetString("ERROR_UPLOAD_FAILURE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_UPLOAD_TITLE() As String
            Get
                Return ResourceManager.GetString("ERROR_UPLOAD_TITLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property EnterDeviceLoginInformation() As String
            Get
                Return ResourceManager.GetString("EnterDeviceLoginInformation", Culture)
            End Get
        End Property

        Friend ReadOnly Property EnterDevicePassword() As String
            Get
                Return ResourceManager.GetString("EnterDevicePassword", Culture)
            End Get
        End Property

        Friend ReadOnly Property EntryOfPasswordsIsBlockedForThisUser() As String
            Get
                Return ResourceManager.GetString("EntryOfPasswordsIsBlockedForThisUser", Culture)
            End Get
        End Property

        Friend ReadOnly Property EntryOfPasswordsIsBlockedForXMinutes() As String
            Get
                Return ResourceManager.GetString("EntryOfPasswordsIsBlockedForXMinutes", Culture)
            End Get
        End Property

        Friend ReadOnly Property FNumber() As String
            Get
                Return ResourceManager.GetString("FNumber", Culture)
            End Get
        End Property

        Friend ReadOnly Property FunctionGroupIECIsDisabled() As String
            Get
                Return ResourceManager.GetString("FunctionGroupIECIsDisabled", Culture)
            End Get
        End Property

        Friend ReadOnly Property GeneralEnableUserSetToNo() As String
            Get
                Return ResourceManager.GetString("GeneralEnableUserSetToNo", Culture)
            End Get
        End Property

        Friend ReadOnly Property GetPermission() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GetPermission", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HigherLevelPasswordIsRequired() As String
            Get
                Return ResourceManager.GetString("HigherLevelPasswordIsRequired", Culture)
            End Get
        End Property

        Friend ReadOnly Property IdentyfingIED() As String
            Get
                Return ResourceManager.GetString("IdentyfingIED", Culture)
            End Get
        End Property

        Friend ReadOnly Property InsufficientAccessRights() As String
            Get
                Return ResourceManager.GetString("InsufficientAccessRights", Culture)
            End Get
        End Property

        Friend ReadOnly Property LastSuccessfulLogin() As String
            Get
                Return ResourceManager.GetString("LastSuccessfulLogin", Culture)
            End Get
        End Property

        Friend ReadOnly Property LastUnsuccessfulLogin() As String
            Get
                Return ResourceManager.GetString("LastUnsuccessfulLogin", Culture)
            End Get
        End Property

        Friend ReadOnly Property LoggingOff() As String
            Get
                Return ResourceManager.GetString("LoggingOff", Culture)
            End Get
        End Property

        Friend ReadOnly Property Model() As String
            Get
                Return ResourceManager.GetString("Model", Culture)
            End Get
        End Property

        Friend ReadOnly Property Mx70_ACTIVE_BANK() As String
            Get
                Return ResourceManager.GetString("Mx70_ACTIVE_BANK", Culture)
            End Get
        End Property

        Friend ReadOnly Property Mx70_BANK_DIR() As String
            Get
                Return ResourceManager.GetString("Mx70_BANK_DIR", Culture)
            End Get
        End Property

        Friend ReadOnly Property Mx70_INACTIVE_BANK() As String
            Get
                Return ResourceManager.GetString("Mx70_INACTIVE_BANK", Culture)
            End Get
        End Property

        Friend ReadOnly Property Mx70_USERNAME() As String
            Get
                Return ResourceManager.GetString("Mx70_USERNAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property NoDeviceFound() As String
            Get
                Return ResourceManager.GetString("NoDeviceFound", Culture)
            End Get
        End Property

        Friend ReadOnly Property NoSigningKeysWarning() As String
            Get
                Return ResourceManager.GetString("NoSigningKeysWarning", Culture)
            End Get
        End Property

        Friend ReadOnly Property OK() As String
            Get
                Return ResourceManager.GetString("OK", Culture)
            End Get
        End Property

        Friend ReadOnly Property OperationAborted() As String
            Get
                Return ResourceManager.GetString("OperationAborted", Culture)
            End Get
        End Property

        Friend ReadOnly Property Password() As String
            Get
                Return ResourceManager.GetString("Password", Culture)
            End Get
        End Property

        Friend ReadOnly Property PasswordsCharactersAreLimitedTo() As String
            Get
                Return ResourceManager.GetString("PasswordsCharactersAreLimitedTo", Culture)
            End Get
        End Property

        Friend ReadOnly Property PasswordsCharactersAreLimitedToLetters() As String
            Get
                Return ResourceManager.GetString("PasswordsCharactersAreLimitedToLetters", Culture)
            End Get
        End Property

        Friend ReadOnly Property PlantReference() As String
            Get
                Return ResourceManager.GetString("PlantReference", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseChangeIEDCToIEC61850Ed1Mode() As String
            Get
                Return ResourceManager.GetString("PleaseChangeIEDCToIEC61850Ed1Mode", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseChooseUsernameAndTypePasswordForDevice() As String
            Get
                Return ResourceManager.GetString("PleaseChooseUsernameAndTypePasswordForDevice", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseEnableFunctionGroupIEC() As String
            Get
                Return ResourceManager.GetString("PleaseEnableFunctionGroupIEC", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSetGeneralEnableUserToYes() As String
            Get
                Return ResourceManager.GetString("PleaseSetGeneralEnableUserToYes", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSwitchTheDeviceToIEC61850Ed1Mode() As String
            Get
                Return ResourceManager.GetString("PleaseSwitchTheDeviceToIEC61850Ed1Mode", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSwitchTheDeviceToIEC61850Ed1ModeOrIEDCToIEC61850Ed2Mode() As String
            Get
                Return ResourceManager.GetString("PleaseSwitchTheDeviceToIEC61850Ed1ModeOrIEDCToIEC61850Ed2Mode", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSwitchTheDeviceToIEC61850Ed2Mode() As String
            Get
                Return ResourceManager.GetString("PleaseSwitchTheDeviceToIEC61850Ed2Mode", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSwitchTheDeviceToIEC61850Ed2ModeOrIEDCToIEC61850Ed1Mode() As String
            Get
                Return ResourceManager.GetString("PleaseSwitchTheDeviceToIEC61850Ed2ModeOrIEDCToIEC61850Ed1Mode", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseTryLater() As String
            Get
                Return ResourceManager.GetString("PleaseTryLater", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseTypeThePasswordForDevice() As String
            Get
                Return ResourceManager.GetString("PleaseTypeThePasswordForDevice", Culture)
            End Get
        End Property

        Friend ReadOnly Property ReadingBankDetails() As String
            Get
                Return ResourceManager.GetString("ReadingBankDetails", Culture)
            End Get
        End Property

        Friend ReadOnly Property ReadingVersions() As String
            Get
                Return ResourceManager.GetString("ReadingVersions", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATE_DOWNLOAD_IN_PROGRESS() As String
            Get
                Return ResourceManager.GetString("STATE_DOWNLOAD_IN_PROGRESS", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATE_UPLOAD_IN_PROGRESS() As String
            Get
                Return ResourceManager.GetString("STATE_UPLOAD_IN_PROGRESS", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_WAITING_FOR_RESTART() As String
            Get
                Return ResourceManager.GetString("STATUS_WAITING_FOR_RESTART", Culture)
            End Get
        End Property

        Friend ReadOnly Property SerialNumber() As String
            Get
                Return ResourceManager.GetString("SerialNumber", Culture)
            End Get
        End Property

        Friend ReadOnly Property SoftwareReference() As String
            Get
                Return ResourceManager.GetString("SoftwareReference", Culture)
            End Get
        End Property

        Friend ReadOnly Property SpecialCharactersNotTranslatable() As String
            Get
                Return ResourceManager.GetString("SpecialCharactersNotTranslatable", Culture)
            End Get
        End Property

        Friend ReadOnly Property SwitchingBanks() As String
            Get
                Return ResourceManager.GetString("SwitchingBanks", Culture)
            End Get
        End Property

        Friend ReadOnly Property TheDeviceIsOperatingInIEC60870_5_104Mode() As String
            Get
                Return ResourceManager.GetString("TheDeviceIsOperatingInIEC60870_5_104Mode", Culture)
            End Get
        End Property

        Friend ReadOnly Property TheDeviceIsOperatingInIEC61850Ed1Mode() As String
            Get
                Return ResourceManager.GetString("TheDeviceIsOperatingInIEC61850Ed1Mode", Culture)
            End Get
        End Property

        Friend ReadOnly Property TheDeviceIsOperatingInIEC61850Ed2Mode() As String
            Get
                Return ResourceManager.GetString("TheDeviceIsOperatingInIEC61850Ed2Mode", Culture)
            End Get
        End Property

        Friend ReadOnly Property TheNumberOfAllowablePasswordAttemptsHasBeenReached() As String
            Get
                Return ResourceManager.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached", Culture)
            End Get
        End Property

        Friend ReadOnly Property ThePasswordOrUsernameYouHaveEnteredIsNotValid() As String
            Get
                Return ResourceManager.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid", Culture)
            End Get
        End Property

        Friend ReadOnly Property ThePasswordYouHaveEnteredIsNotValid() As String
            Get
                Return ResourceManager.GetString("ThePasswordYouHaveEnteredIsNotValid", Culture)
            End Get
        End Property

        Friend ReadOnly Property ThereAreXAttemptsRemaining() As String
            Get
                Return ResourceManager.GetString("ThereAreXAttemptsRemaining", Culture)
            End Get
        End Property

        Friend ReadOnly Property Type() As String
            Get
                Return ResourceManager.GetString("Type", Culture)
            End Get
        End Property

        Friend ReadOnly Property UnsuccessfulLoginCounter() As String
            Get
                Return ResourceManager.GetString("UnsuccessfulLoginCounter", Culture)
            End Get
        End Property

        Friend ReadOnly Property Username() As String
            Get
                Return ResourceManager.GetString("Username", Culture)
            End Get
        End Property

        Friend ReadOnly Property UsernamesCharactersAreLimitedTo() As String
            Get
                Return ResourceManager.GetString("UsernamesCharactersAreLimitedTo", Culture)
            End Get
        End Property

        Friend ReadOnly Property UsernamesCharactersAreLimitedToLetters() As String
            Get
                Return ResourceManager.GetString("UsernamesCharactersAreLimitedToLetters", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_APPLICATION_SETTINGS() As String
            Get
                Return ResourceManager.GetString("VALUE_APPLICATION_SETTINGS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_EXTERNAL_SETTINGS() As String
            Get
                Return ResourceManager.GetString("VALUE_EXTERNAL_SETTINGS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_FAILURE() As String
            Get
                Return ResourceManager.GetString("VALUE_FAILURE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_NOT_AVAILABLE() As String
            Get
                Return ResourceManager.GetString("VALUE_NOT_AVAILABLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_USER_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("VALUE_USER_CONFIGURATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property ValidatingBanks() As String
            Get
                Return ResourceManager.GetString("ValidatingBanks", Culture)
            End Get
        End Property

        Friend ReadOnly Property Warning() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Warning", Culture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module

End Namespace

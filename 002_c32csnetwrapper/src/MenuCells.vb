''' <summary>
''' Friend enum of menu cell numbers grouped by menu. Values repeat across groups:
''' RelayBannerMenuCell and LanguageMenuCell are both 1, and PasswordAttemptsRemainingMenuCell and
''' SoftwareReferenceMenuCell are both 17. Turning a value back into a member name therefore cannot
''' tell these apart.
''' </summary>
Friend Enum MenuCells

    'Main Menu
    RelayBannerMenuCell = 1
    PasswordAttemptsRemainingMenuCell = 17
    BlockedPasswordTimerLeftMenuCell = 18

    'Password
    PasswordMenuCell = 2

    'Settings
    ActiveAccessLevelMenuCell = 208
    PasswordControlMenuCell = 209
    CyberSecurityFeatureMenuCell = 223
    EncryptedPasswordMenuCell = 225
    CyberSecurityBrickIntSaltMenuCell = 229
    ''' <summary>
    ''' At 33, this lies outside the 208 to 244 range of the other Settings cells.
    ''' </summary>
    CyberSecurityBrickIntUserName1MenuCell = 33
    CyberSecurityBrickIntUsernameMenuCell = 241
    CyberSecurityBrickIntNumUsersMenuCell = 242
    CyberSecurityBrickIntNewHashedPasswordMenuCell = 244

    'Status
    LanguageMenuCell = 1
    DescriptionMenuCell = 4
    PlantReferenceMenuCell = 5
    ModelNumberMenuCell = 6
    SerialNumberMenuCell = 8
    FrequencyMenuCell = 9
    SoftwareReferenceMenuCell = 17
    CalvitecPx40EditionMenuCell = 21

    'Configuration -> Settings transfer
    SettingTransferMenuCell = &HBF03
    ReadOnlyModeMenuCell = &HBF07
    EncryptionKeyMenuCell = &HBF10

    'Miscellaneous
    SwitchConfBankMenuCell = &H1905
    ActiveConfNameMenuCell = &H1910
    ActiveConfRevMenuCell = &H1911
    InactConfNameMenuCell = &H1920
    InactConfRevMenuCell = &H1921
    ControlInputsMenuCell = &H92F

    'Cyber Security
    ConnectedInterfaceMenuCell = &HBF11
    CyberSecurityColumnRefMenuCell = &HBF12
    CyberSecurityFirstPortControlRefMenuCell = &HBF13
    CyberSecurityLastPortControlRefMenuCell = &HBF14

    ''' <summary>
    ''' Listed outside any group, and its value 16 is decimal.
    ''' </summary>
    CircuitBreakerControlMenuCell = 16

End Enum

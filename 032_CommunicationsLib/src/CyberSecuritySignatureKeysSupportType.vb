''' <summary>
''' The device's signature key support, as read from the device (0 when the read fails).
''' </summary>
Public Enum CyberSecuritySignatureKeysSupportType
    SkNoKeys = 0
    SkDevelopmentKeysSupport = 1
    SkFullSignatureSupport = 2
End Enum

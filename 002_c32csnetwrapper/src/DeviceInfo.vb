''' <summary>
''' A container for
''' identifying information
''' about a physical device.
''' </summary>
Public Class DeviceInfo
    ''' <summary>
    ''' 17 and 33 are one more than the 16- and 32-character text limits given in the summary below.
    ''' </summary>
    Protected Const SHORT_TEXT_LENGTH As Integer = 17
    Protected Const LONG_TEXT_LENGTH As Integer = 33
    ''' <summary>
    ''' Physical devices are (almost?) always preloaded with 
    ''' default, factory specified texts, and they can be 
    ''' modified within the device ranges to more appropriately 
    ''' suit the device's specific purpose. The short texts can 
    ''' be up to 16 characters long, and the long texts can be 
    ''' up to 32 characters long. The IED uses the first 
    ''' character of the texts to store information relating 
    ''' to the activity and mode of the device. Possible 
    ''' characters that can be stored in element point 1 are:
    '''' '0'       = Offline: Configuration Mode
    '''' '1'       = Online: Operational Mode
    ''' Furthermore, if the first character of the 
    ''' "REL: BANNER" is a "#", then this indicates that the 
    ''' IED is powering up. If the first character is a 
    ''' space (" "), then the relay has powered up 
    ''' successfully in the offline configuration mode.
    ''' </summary>
    Public description As String
    ''' <summary>
    ''' Text fields start as Nothing, not empty strings, until a caller fills them.
    ''' </summary>
    Public plantReference As String
    Public modelNumber As String
    Public serialNumber As String
    Public softwareReference As String
    Public relayBanner As String
    ''' <summary>
    ''' These two are Integer flags, not text, and stay 0 until a caller sets them.
    ''' </summary>
    Public doesPasswordControlCellExist As Integer
    Public doesCyberSecurityFeatureCellExist As Integer
End Class

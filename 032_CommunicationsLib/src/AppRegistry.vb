''' <summary>
''' Registry key paths for settings, plain and under WOW6432Node redirection.
''' </summary>
Public Class AppRegistry
    Public Const COMPANY_REGISTRY_PATH = "Software\Zallanex Electric"
    Public Const COMPANY_REGISTRY_PATH_X64 = "Software\WOW6432Node\Zallanex Electric"
End Class

Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The library's strings (Resources.resx).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("SCLLib.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ERROR_ACCESS_TO_PATH_DENIED() As String
            Get
                Return ResourceManager.GetString("ERROR_ACCESS_TO_PATH_DENIED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_INVALID_PRIVATE_TYPE() As String
            Get
                Return ResourceManager.GetString("ERROR_INVALID_PRIVATE_TYPE", Culture)
            End Get
        End Property

        Friend ReadOnly Property SCHEMA_ERROR_MAJOR() As String
            Get
                Return ResourceManager.GetString("SCHEMA_ERROR_MAJOR", Culture)
            End Get
        End Property

        Friend ReadOnly Property SCHEMA_ERROR_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("SCHEMA_ERROR_NOT_VALID", Culture)
            End Get
        End Property
    End Module
End Namespace

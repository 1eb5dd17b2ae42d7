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
                    resourceMan = New Global.System.Resources.ResourceManager("gMsgBox.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ButtonAbort() As String
            Get
                Return ResourceManager.GetString("ButtonAbort", Culture)
            End Get
        End Property

        Friend ReadOnly Property ButtonCancel() As String
            Get
                Return ResourceManager.GetString("ButtonCancel", Culture)
            End Get
        End Property

        Friend ReadOnly Property ButtonIgnore() As String
            Get
                Return ResourceManager.GetString("ButtonIgnore", Culture)
            End Get
        End Property

        Friend ReadOnly Property ButtonNo() As String
            Get
                Return ResourceManager.GetString("ButtonNo", Culture)
            End Get
        End Property

        Friend ReadOnly Property ButtonOK() As String
            Get
                Return ResourceManager.GetString("ButtonOK", Culture)
            End Get
        End Property

        Friend ReadOnly Property ButtonRetry() As String
            Get
                Return ResourceManager.GetString("ButtonRetry", Culture)
            End Get
        End Property

        Friend ReadOnly Property ButtonUser1() As String
            Get
                Return ResourceManager.GetString("ButtonUser1", Culture)
            End Get
        End Property

        Friend ReadOnly Property ButtonUser2() As String
            Get
                Return ResourceManager.GetString("ButtonUser2", Culture)
            End Get
        End Property

        Friend ReadOnly Property ButtonYes() As String
            Get
                Return ResourceManager.GetString("ButtonYes", Culture)
            End Get
        End Property

        Friend ReadOnly Property Invalid_Input() As String
            Get
                Return ResourceManager.GetString("Invalid_Input", Culture)
            End Get
        End Property

        Friend ReadOnly Property LabelAbort() As String
            Get
                Return ResourceManager.GetString("LabelAbort", Culture)
            End Get
        End Property

        Friend ReadOnly Property LabelCancel() As String
            Get
                Return ResourceManager.GetString("LabelCancel", Culture)
            End Get
        End Property

        Friend ReadOnly Property LabelDoNotShow() As String
            Get
                Return ResourceManager.GetString("LabelDoNotShow", Culture)
            End Get
        End Property

        Friend ReadOnly Property LabelIgnore() As String
            Get
                Return ResourceManager.GetString("LabelIgnore", Culture)
            End Get
        End Property

        Friend ReadOnly Property LabelNo() As String
            Get
                Return ResourceManager.GetString("LabelNo", Culture)
            End Get
        End Property

        Friend ReadOnly Property LabelOK() As String
            Get
                Return ResourceManager.GetString("LabelOK", Culture)
            End Get
        End Property

        Friend ReadOnly Property LabelRetry() As String
            Get
                Return ResourceManager.GetString("LabelRetry", Culture)
            End Get
        End Property

        Friend ReadOnly Property LabelYes() As String
            Get
                Return ResourceManager.GetString("LabelYes", Culture)
            End Get
        End Property
    End Module
End Namespace

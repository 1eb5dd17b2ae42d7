Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.5.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property Address_PreferredAddress_Courier() As Integer
            Get
                Return CType(Me("Address_PreferredAddress_Courier"),Integer)
            End Get
            Set
                Me("Address_PreferredAddress_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property UseDefaultAddress_Courier() As Boolean
            Get
                Return CType(Me("UseDefaultAddress_Courier"),Boolean)
            End Get
            Set
                Me("UseDefaultAddress_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property DefaultAddress_Courier() As Integer
            Get
                Return CType(Me("DefaultAddress_Courier"),Integer)
            End Get
            Set
                Me("DefaultAddress_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("50")>  _
        Public Property BusyHoldOff_Courier() As Long
            Get
                Return CType(Me("BusyHoldOff_Courier"),Long)
            End Get
            Set
                Me("BusyHoldOff_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("100")>  _
        Public Property BusyCount_Courier() As Long
            Get
                Return CType(Me("BusyCount_Courier"),Long)
            End Get
            Set
                Me("BusyCount_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("100")>  _
        Public Property ResetResponse_Courier() As Long
            Get
                Return CType(Me("ResetResponse_Courier"),Long)
            End Get
            Set
                Me("ResetResponse_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property TryCount_Courier() As Long
            Get
                Return CType(Me("TryCount_Courier"),Long)
            End Get
            Set
                Me("TryCount_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property TransmitDelay_Courier() As Long
            Get
                Return CType(Me("TransmitDelay_Courier"),Long)
            End Get
            Set
                Me("TransmitDelay_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("15")>  _
        Public Property GlobalTransmit_Courier() As Long
            Get
                Return CType(Me("GlobalTransmit_Courier"),Long)
            End Get
            Set
                Me("GlobalTransmit_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("COM1")>  _
        Public Property ComPort_Courier() As String
            Get
                Return CType(Me("ComPort_Courier"),String)
            End Get
            Set
                Me("ComPort_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("19200")>  _
        Public Property BaudRate_Courier() As String
            Get
                Return CType(Me("BaudRate_Courier"),String)
            End Get
            Set
                Me("BaudRate_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("11 Bit")>  _
        Public Property Frame_Courier() As String
            Get
                Return CType(Me("Frame_Courier"),String)
            End Get
            Set
                Me("Frame_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ConfigurationBase_Courier() As String
            Get
                Return CType(Me("ConfigurationBase_Courier"),String)
            End Get
            Set
                Me("ConfigurationBase_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property ConfigGroupType_Courier() As Integer
            Get
                Return CType(Me("ConfigGroupType_Courier"),Integer)
            End Get
            Set
                Me("ConfigGroupType_Courier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Options_UseDefaultAddress_FTP() As Boolean
            Get
                Return CType(Me("Options_UseDefaultAddress_FTP"),Boolean)
            End Get
            Set
                Me("Options_UseDefaultAddress_FTP") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Options_DefaultAddress_FTP() As String
            Get
                Return CType(Me("Options_DefaultAddress_FTP"),String)
            End Get
            Set
                Me("Options_DefaultAddress_FTP") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.0.0.0")>  _
        Public Property PreferredAddress_FTP() As String
            Get
                Return CType(Me("PreferredAddress_FTP"),String)
            End Get
            Set
                Me("PreferredAddress_FTP") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property Address_PreferredAddress_103() As Integer
            Get
                Return CType(Me("Address_PreferredAddress_103"),Integer)
            End Get
            Set
                Me("Address_PreferredAddress_103") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("19200")>  _
        Public Property Options_BaudRate_103() As String
            Get
                Return CType(Me("Options_BaudRate_103"),String)
            End Get
            Set
                Me("Options_BaudRate_103") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("COM1")>  _
        Public Property Options_ComPort_103() As String
            Get
                Return CType(Me("Options_ComPort_103"),String)
            End Get
            Set
                Me("Options_ComPort_103") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Even")>  _
        Public Property Options_Parity_103() As Global.System.IO.Ports.Parity
            Get
                Return CType(Me("Options_Parity_103"),Global.System.IO.Ports.Parity)
            End Get
            Set
                Me("Options_Parity_103") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10000")>  _
        Public Property Options_Timeout_103() As Long
            Get
                Return CType(Me("Options_Timeout_103"),Long)
            End Get
            Set
                Me("Options_Timeout_103") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Options_UseDefaultAddress_103() As Boolean
            Get
                Return CType(Me("Options_UseDefaultAddress_103"),Boolean)
            End Get
            Set
                Me("Options_UseDefaultAddress_103") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property Options_DefaultAddress_103() As Integer
            Get
                Return CType(Me("Options_DefaultAddress_103"),Integer)
            End Get
            Set
                Me("Options_DefaultAddress_103") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("20000")>  _
        Public Property Response_Courier() As Long
            Get
                Return CType(Me("Response_Courier"),Long)
            End Get
            Set
                Me("Response_Courier") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.CommunicationsLib.My.MySettings
            Get
                Return Global.CommunicationsLib.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

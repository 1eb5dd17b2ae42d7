Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.7.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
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
         Global.System.Configuration.DefaultSettingValueAttribute("600, 500")>  _
        Public Property MainForm_Size() As Global.System.Drawing.Size
            Get
                Return CType(Me("MainForm_Size"),Global.System.Drawing.Size)
            End Get
            Set
                Me("MainForm_Size") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("100, 100")>  _
        Public Property MainForm_Location() As Global.System.Drawing.Point
            Get
                Return CType(Me("MainForm_Location"),Global.System.Drawing.Point)
            End Get
            Set
                Me("MainForm_Location") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Normal")>  _
        Public Property MainForm_WindowState() As Global.System.Windows.Forms.FormWindowState
            Get
                Return CType(Me("MainForm_WindowState"),Global.System.Windows.Forms.FormWindowState)
            End Get
            Set
                Me("MainForm_WindowState") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property Explorer_GroupState() As Boolean
            Get
                Return CType(Me("Explorer_GroupState"),Boolean)
            End Get
            Set
                Me("Explorer_GroupState") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("LargeIcon")>  _
        Public Property Explorer_View() As Global.System.Windows.Forms.View
            Get
                Return CType(Me("Explorer_View"),Global.System.Windows.Forms.View)
            End Get
            Set
                Me("Explorer_View") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("100")>  _
        Public Property Explorer_ColumnNameWidth() As Integer
            Get
                Return CType(Me("Explorer_ColumnNameWidth"),Integer)
            End Get
            Set
                Me("Explorer_ColumnNameWidth") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("100")>  _
        Public Property Explorer_ColumnSubNetworkWidth() As Integer
            Get
                Return CType(Me("Explorer_ColumnSubNetworkWidth"),Integer)
            End Get
            Set
                Me("Explorer_ColumnSubNetworkWidth") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("300")>  _
        Public Property Explorer_ColumnDescriptionWidth() As Integer
            Get
                Return CType(Me("Explorer_ColumnDescriptionWidth"),Integer)
            End Get
            Set
                Me("Explorer_ColumnDescriptionWidth") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("60")>  _
        Public Property Explorer_ColumnTypeWidth() As Integer
            Get
                Return CType(Me("Explorer_ColumnTypeWidth"),Integer)
            End Get
            Set
                Me("Explorer_ColumnTypeWidth") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("80")>  _
        Public Property Explorer_ColumnConfigRevWidth() As Integer
            Get
                Return CType(Me("Explorer_ColumnConfigRevWidth"),Integer)
            End Get
            Set
                Me("Explorer_ColumnConfigRevWidth") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Explorer_ColumnNameDisplayIndex() As Integer
            Get
                Return CType(Me("Explorer_ColumnNameDisplayIndex"),Integer)
            End Get
            Set
                Me("Explorer_ColumnNameDisplayIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property Explorer_ColumnSubNetworkDisplayIndex() As Integer
            Get
                Return CType(Me("Explorer_ColumnSubNetworkDisplayIndex"),Integer)
            End Get
            Set
                Me("Explorer_ColumnSubNetworkDisplayIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property Explorer_ColumnDescriptionDisplayIndex() As Integer
            Get
                Return CType(Me("Explorer_ColumnDescriptionDisplayIndex"),Integer)
            End Get
            Set
                Me("Explorer_ColumnDescriptionDisplayIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property Explorer_ColumnTypeDisplayIndex() As Integer
            Get
                Return CType(Me("Explorer_ColumnTypeDisplayIndex"),Integer)
            End Get
            Set
                Me("Explorer_ColumnTypeDisplayIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
        Public Property Explorer_ColumnConfigRevDisplayIndex() As Integer
            Get
                Return CType(Me("Explorer_ColumnConfigRevDisplayIndex"),Integer)
            End Get
            Set
                Me("Explorer_ColumnConfigRevDisplayIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property Options_Always_Validate_Against_Schema() As Boolean
            Get
                Return CType(Me("Options_Always_Validate_Against_Schema"),Boolean)
            End Get
            Set
                Me("Options_Always_Validate_Against_Schema") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Options_Always_Activate_After_Download() As Boolean
            Get
                Return CType(Me("Options_Always_Activate_After_Download"),Boolean)
            End Get
            Set
                Me("Options_Always_Activate_After_Download") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile1() As String
            Get
                Return CType(Me("RecentFile1"),String)
            End Get
            Set
                Me("RecentFile1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile2() As String
            Get
                Return CType(Me("RecentFile2"),String)
            End Get
            Set
                Me("RecentFile2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile3() As String
            Get
                Return CType(Me("RecentFile3"),String)
            End Get
            Set
                Me("RecentFile3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile4() As String
            Get
                Return CType(Me("RecentFile4"),String)
            End Get
            Set
                Me("RecentFile4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile5() As String
            Get
                Return CType(Me("RecentFile5"),String)
            End Get
            Set
                Me("RecentFile5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile0() As String
            Get
                Return CType(Me("RecentFile0"),String)
            End Get
            Set
                Me("RecentFile0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile6() As String
            Get
                Return CType(Me("RecentFile6"),String)
            End Get
            Set
                Me("RecentFile6") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile7() As String
            Get
                Return CType(Me("RecentFile7"),String)
            End Get
            Set
                Me("RecentFile7") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile8() As String
            Get
                Return CType(Me("RecentFile8"),String)
            End Get
            Set
                Me("RecentFile8") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RecentFile9() As String
            Get
                Return CType(Me("RecentFile9"),String)
            End Get
            Set
                Me("RecentFile9") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
        Public Property NumberOfRecentFiles() As Integer
            Get
                Return CType(Me("NumberOfRecentFiles"),Integer)
            End Get
            Set
                Me("NumberOfRecentFiles") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Inhibit_Comms_Parameters_Warning_MsgBox() As Boolean
            Get
                Return CType(Me("Inhibit_Comms_Parameters_Warning_MsgBox"),Boolean)
            End Get
            Set
                Me("Inhibit_Comms_Parameters_Warning_MsgBox") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Inihibit_Download_Complete_MsgBox() As Boolean
            Get
                Return CType(Me("Inihibit_Download_Complete_MsgBox"),Boolean)
            End Get
            Set
                Me("Inihibit_Download_Complete_MsgBox") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Inhibit_Config_Management_Px40_MsgBox() As Boolean
            Get
                Return CType(Me("Inhibit_Config_Management_Px40_MsgBox"),Boolean)
            End Get
            Set
                Me("Inhibit_Config_Management_Px40_MsgBox") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Always_Open_For_Restricted_Editing_MsgBox() As Boolean
            Get
                Return CType(Me("Always_Open_For_Restricted_Editing_MsgBox"),Boolean)
            End Get
            Set
                Me("Always_Open_For_Restricted_Editing_MsgBox") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("en-GB")>  _
        Public Property UserLanguage() As String
            Get
                Return CType(Me("UserLanguage"),String)
            End Get
            Set
                Me("UserLanguage") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property New_Always_install_templates() As Boolean
            Get
                Return CType(Me("New_Always_install_templates"),Boolean)
            End Get
            Set
                Me("New_Always_install_templates") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("618, 539")>  _
        Public Property New_Size() As Global.System.Drawing.Size
            Get
                Return CType(Me("New_Size"),Global.System.Drawing.Size)
            End Get
            Set
                Me("New_Size") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Log_Col_order_icon() As Integer
            Get
                Return CType(Me("Log_Col_order_icon"),Integer)
            End Get
            Set
                Me("Log_Col_order_icon") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property Log_Col_order_Num() As Integer
            Get
                Return CType(Me("Log_Col_order_Num"),Integer)
            End Get
            Set
                Me("Log_Col_order_Num") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property Log_Col_order_Desc() As Integer
            Get
                Return CType(Me("Log_Col_order_Desc"),Integer)
            End Get
            Set
                Me("Log_Col_order_Desc") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property Log_Col_order_Cat() As Integer
            Get
                Return CType(Me("Log_Col_order_Cat"),Integer)
            End Get
            Set
                Me("Log_Col_order_Cat") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MCLEditor_Warn_on_errors_on_download() As Boolean
            Get
                Return CType(Me("MCLEditor_Warn_on_errors_on_download"),Boolean)
            End Get
            Set
                Me("MCLEditor_Warn_on_errors_on_download") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property MCLEditor_GroupBoxStates() As Global.System.Collections.ArrayList
            Get
                Return CType(Me("MCLEditor_GroupBoxStates"),Global.System.Collections.ArrayList)
            End Get
            Set
                Me("MCLEditor_GroupBoxStates") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MCLEditor_Ask_for_dataset_confrev_change() As Boolean
            Get
                Return CType(Me("MCLEditor_Ask_for_dataset_confrev_change"),Boolean)
            End Get
            Set
                Me("MCLEditor_Ask_for_dataset_confrev_change") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MCLEditor_Always_increment_dataset_confrev() As Boolean
            Get
                Return CType(Me("MCLEditor_Always_increment_dataset_confrev"),Boolean)
            End Get
            Set
                Me("MCLEditor_Always_increment_dataset_confrev") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("179")>  _
        Public Property Explorer_Split() As Integer
            Get
                Return CType(Me("Explorer_Split"),Integer)
            End Get
            Set
                Me("Explorer_Split") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("400, 320")>  _
        Public Property Explorer_Size() As Global.System.Drawing.Size
            Get
                Return CType(Me("Explorer_Size"),Global.System.Drawing.Size)
            End Get
            Set
                Me("Explorer_Size") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MainForm_Show_Toolbar() As Boolean
            Get
                Return CType(Me("MainForm_Show_Toolbar"),Boolean)
            End Get
            Set
                Me("MainForm_Show_Toolbar") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MainForm_Show_MdiTab() As Boolean
            Get
                Return CType(Me("MainForm_Show_MdiTab"),Boolean)
            End Get
            Set
                Me("MainForm_Show_MdiTab") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MainForm_Show_StatusBar() As Boolean
            Get
                Return CType(Me("MainForm_Show_StatusBar"),Boolean)
            End Get
            Set
                Me("MainForm_Show_StatusBar") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Always_delete_dataset_FCDA() As Boolean
            Get
                Return CType(Me("Always_delete_dataset_FCDA"),Boolean)
            End Get
            Set
                Me("Always_delete_dataset_FCDA") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MCLEditor_Ask_ExtRef_assign() As Boolean
            Get
                Return CType(Me("MCLEditor_Ask_ExtRef_assign"),Boolean)
            End Get
            Set
                Me("MCLEditor_Ask_ExtRef_assign") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MCLEditor_Always_assign_ExtRef() As Boolean
            Get
                Return CType(Me("MCLEditor_Always_assign_ExtRef"),Boolean)
            End Get
            Set
                Me("MCLEditor_Always_assign_ExtRef") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MCLEditor_Large_icons() As Boolean
            Get
                Return CType(Me("MCLEditor_Large_icons"),Boolean)
            End Get
            Set
                Me("MCLEditor_Large_icons") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("210")>  _
        Public Property MCLEditor_SplitWidth() As Integer
            Get
                Return CType(Me("MCLEditor_SplitWidth"),Integer)
            End Get
            Set
                Me("MCLEditor_SplitWidth") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property LanguageSelected() As Boolean
            Get
                Return CType(Me("LanguageSelected"),Boolean)
            End Get
            Set
                Me("LanguageSelected") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property IEC_Edition() As String
            Get
                Return CType(Me("IEC_Edition"),String)
            End Get
            Set
                Me("IEC_Edition") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("V03.1")>  _
        Public Property SCL_SchemaVersion() As String
            Get
                Return CType(Me("SCL_SchemaVersion"),String)
            End Get
            Set
                Me("SCL_SchemaVersion") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("34.100:1.0,34.101:1.0,34.1:1.0:SbusAp=NoRed#PbusAp=None")>  _
        Public ReadOnly Property DefaultTransformationsList() As String
            Get
                Return CType(Me("DefaultTransformationsList"),String)
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.IEC61850_IED_Configurator.My.MySettings
            Get
                Return Global.IEC61850_IED_Configurator.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

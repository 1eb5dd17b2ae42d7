' Shows message dialogs through shared Show overloads, each of which builds a new gMsgBox from the
' shared parent form and render mode and forwards to its twelve-argument Show. Arguments an
' overload does not take get fixed defaults: empty user captions, InfoIcon.None, Button1 as
' default, GroupMiddle layout, a hidden check box with an empty caption, and False for both check
' states. ShowWithLog follows the same path through gMsgBoxWithLog and adds the log lines as a
' final argument. Parent and RenderMode are shared, so setting them once affects every later
' dialog.
Imports System.Windows.Forms

Public Class MessageBox
    Private Shared m_Parent As Form = Nothing
    Private Shared m_Render As RenderMode = RenderMode.Standard
    ''' <summary>
    ''' Shared by all callers; while no parent has been set, Nothing is handed to the dialog as it
    ''' stands.
    ''' </summary>
    Public Shared Property [Parent] As Form
        Get
            Return m_Parent
        End Get
        Set(value As Form)
            m_Parent = value
        End Set
    End Property

    Public Shared Property RenderMode As RenderMode
        Get
            Return m_Render
        End Get
        Set(value As RenderMode)
            m_Render = value
        End Set
    End Property

    ''' <summary>
    ''' Shortest form: no caption and only the OK button.
    ''' </summary>
    Public Overloads Shared Function Show(Message As String) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, String.Empty, Buttons.OK, String.Empty, String.Empty, InfoIcon.None, MessageBoxDefaultButton.Button1, ButtonsLayout.GroupMiddle, UserCheckBox.Hidden, String.Empty, False, False)
    End Function
    Public Overloads Shared Function Show(Message As String, Caption As String) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, Buttons.OK, String.Empty, String.Empty, InfoIcon.None, MessageBoxDefaultButton.Button1, ButtonsLayout.GroupMiddle, UserCheckBox.Hidden, String.Empty, False, False)
    End Function
    Public Overloads Shared Function Show(Message As String, Caption As String, ShowButtons As Buttons) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, String.Empty, String.Empty, InfoIcon.None, MessageBoxDefaultButton.Button1, ButtonsLayout.GroupMiddle, UserCheckBox.Hidden, String.Empty, False, False)
    End Function
    ''' <summary>
    ''' Adds captions for the two user buttons; every shorter overload passes String.Empty for both.
    ''' </summary>
    Public Overloads Shared Function Show(Message As String, Caption As String, ShowButtons As Buttons, User1Caption As String, User2Caption As String) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, User1Caption, User2Caption, InfoIcon.None, MessageBoxDefaultButton.Button1, ButtonsLayout.GroupMiddle, UserCheckBox.Hidden, String.Empty, False, False)
    End Function
    Public Overloads Shared Function Show(Message As String, Caption As String, ShowButtons As Buttons, User1Caption As String, User2Caption As String, Icon As InfoIcon) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, User1Caption, User2Caption, Icon, MessageBoxDefaultButton.Button1, ButtonsLayout.GroupMiddle, UserCheckBox.Hidden, String.Empty, False, False)
    End Function

    ''' <summary>
    ''' DefaultButton is taken here and by the next two overloads; every other overload fixes it at
    ''' Button1.
    ''' </summary>
    Public Overloads Shared Function Show(Message As String, Caption As String, ShowButtons As Buttons, User1Caption As String, User2Caption As String, Icon As InfoIcon, DefaultButton As MessageBoxDefaultButton) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, User1Caption, User2Caption, Icon, DefaultButton, ButtonsLayout.GroupMiddle, UserCheckBox.Hidden, String.Empty, False, False)
    End Function

    Public Overloads Shared Function Show(Message As String, Caption As String, ShowButtons As Buttons, User1Caption As String, User2Caption As String, Icon As InfoIcon, DefaultButton As MessageBoxDefaultButton, Layout As ButtonsLayout) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, User1Caption, User2Caption, Icon, DefaultButton, Layout, UserCheckBox.Hidden, String.Empty, False, False)
    End Function

    ''' <summary>
    ''' Full form. OutputCheckState is ByRef and goes straight to gMsgBox.Show; the overloads
    ''' without it pass the literal False there, so no check state can come back from them.
    ''' </summary>
    Public Overloads Shared Function Show(Message As String, Caption As String, ShowButtons As Buttons, User1Caption As String, User2Caption As String, Icon As InfoIcon, DefaultButton As MessageBoxDefaultButton, Layout As ButtonsLayout,
                                          CheckBox As UserCheckBox, CheckBoxCaption As String, InitialCheckState As Boolean, ByRef OutputCheckState As Boolean) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, User1Caption, User2Caption, Icon, DefaultButton, Layout, CheckBox, CheckBoxCaption, InitialCheckState, OutputCheckState)
    End Function

    ''' <summary>
    ''' Check-box form without user captions or a choice of default button: captions are
    ''' String.Empty and Button1 is the default; the argument order differs from the full form, with
    ''' Icon right after ShowButtons.
    ''' </summary>
    Public Overloads Shared Function Show(Message As String, Caption As String, ShowButtons As Buttons,
                                          Icon As InfoIcon, Layout As ButtonsLayout,
                                          CheckBox As UserCheckBox, CheckBoxCaption As String, InitialCheckState As Boolean, ByRef OutputCheckState As Boolean) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, String.Empty, String.Empty, Icon, MessageBoxDefaultButton.Button1, Layout, CheckBox, CheckBoxCaption, InitialCheckState, OutputCheckState)
    End Function

    ''' <summary>
    ''' Icon without user captions; the layout stays GroupMiddle and the check box stays hidden.
    ''' </summary>
    Public Overloads Shared Function Show(Message As String, Caption As String, ShowButtons As Buttons,
                                          Icon As InfoIcon) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, String.Empty, String.Empty, Icon, MessageBoxDefaultButton.Button1, ButtonsLayout.GroupMiddle, UserCheckBox.Hidden, String.Empty, False, False)
    End Function

    ''' <summary>
    ''' As above, but with a chosen button layout.
    ''' </summary>
    Public Overloads Shared Function Show(Message As String, Caption As String, ShowButtons As Buttons,
                                          Icon As InfoIcon, Layout As ButtonsLayout) As MessageBoxResult
        Dim Temp As New gMsgBox(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, String.Empty, String.Empty, Icon, MessageBoxDefaultButton.Button1, Layout, UserCheckBox.Hidden, String.Empty, False, False)
    End Function

    ''' <summary>
    ''' Like the Icon and Layout overload but builds a gMsgBoxWithLog, whose Show takes Logs as a
    ''' thirteenth argument after the check-box values; the check box is hidden and its state is
    ''' discarded.
    ''' </summary>
    Public Overloads Shared Function ShowWithLog(Message As String, Caption As String, Logs() As String, ShowButtons As Buttons,
                                          Icon As InfoIcon, Layout As ButtonsLayout) As MessageBoxResult
        Dim Temp As New gMsgBoxWithLog(m_Parent, m_Render)
        Return Temp.Show(Message, Caption, ShowButtons, String.Empty, String.Empty, Icon, MessageBoxDefaultButton.Button1, Layout, UserCheckBox.Hidden, String.Empty, False, False, Logs)
    End Function
End Class

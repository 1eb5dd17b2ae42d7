' Shows a text-input dialog through shared Show overloads: each call builds a fresh frmUser_Input
' from the shared parent form and render mode, fills any argument it does not take with
' String.Empty, and returns that form's Show result unchanged. Parent and RenderMode are shared
' state, so setting them once applies to every later dialog from any caller until changed.
Imports System.Windows.Forms

Public Class InputBox
    Private Shared m_Parent As Form = Nothing
    Private Shared m_Render As RenderMode = RenderMode.Standard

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

    Public Overloads Shared Function Show(Prompt As String) As String
        Dim Temp As New frmUser_Input(m_Parent, m_Render)
        Return Temp.Show(Prompt, String.Empty, String.Empty, String.Empty, String.Empty)
    End Function

    Public Overloads Shared Function Show(Prompt As String, Title As String) As String
        Dim Temp As New frmUser_Input(m_Parent, m_Render)
        Return Temp.Show(Prompt, Title, String.Empty, String.Empty, String.Empty)
    End Function

    Public Overloads Shared Function Show(Prompt As String, Title As String, DefaultResponse As String) As String
        Dim Temp As New frmUser_Input(m_Parent, m_Render)
        Return Temp.Show(Prompt, Title, DefaultResponse, String.Empty, String.Empty)
    End Function

    ''' <summary>
    ''' Only overload that forwards validation; the shorter ones pass String.Empty for
    ''' ValidationExpr and InvalidMsg.
    ''' </summary>
    Public Overloads Shared Function Show(Prompt As String, Title As String, DefaultResponse As String, ValidationExpr As String, InvalidMsg As String) As String
        Dim Temp As New frmUser_Input(m_Parent, m_Render)
        Return Temp.Show(Prompt, Title, DefaultResponse, ValidationExpr, InvalidMsg)
    End Function
End Class

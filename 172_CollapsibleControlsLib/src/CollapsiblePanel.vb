''' <summary>
''' A panel with a title bar over a content panel; clicking the title bar folds the content away
''' or shows it again.
''' </summary>
Public Class CollapsiblePanel
    Inherits Panel

    Private ReadOnly m_TitleBar As New Label With {.Dock = DockStyle.Top, .Height = 20, .TextAlign = ContentAlignment.MiddleLeft,
                                                   .BackColor = SystemColors.ActiveCaption, .ForeColor = SystemColors.ActiveCaptionText,
                                                   .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}

    Public Sub New()
        ContentPanel = New Panel With {.Dock = DockStyle.Fill}
        Controls.Add(ContentPanel)
        Controls.Add(m_TitleBar)
        AddHandler m_TitleBar.Click, AddressOf TitleBar_Click
    End Sub

    ''' <summary>The panel that holds the content.</summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public ReadOnly Property ContentPanel As Panel

    Public Property Title As String
        Get
            Return m_TitleBar.Text
        End Get
        Set(ByVal value As String)
            m_TitleBar.Text = value
        End Set
    End Property

    Public Property Collapsed As Boolean
        Get
            Return Not ContentPanel.Visible
        End Get
        Set(ByVal value As Boolean)
            ContentPanel.Visible = Not value
        End Set
    End Property

    Private Sub TitleBar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Collapsed = Not Collapsed
    End Sub

End Class

''' <summary>
''' The outer collapsible panel of a group of collapsible panels; it tells when the size it needs
''' changes, so a scrolling host can follow.
''' </summary>
Public Class CollapsiblePanelGroup
    Inherits CollapsiblePanel

    Public Event MinSizeChanged(ByVal sender As Object, ByVal e As EventArgs)

    Private m_LastPreferredSize As Size

    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        MyBase.OnLayout(levent)
        Dim Preferred As Size = PreferredSize
        If Preferred <> m_LastPreferredSize Then
            m_LastPreferredSize = Preferred
            RaiseEvent MinSizeChanged(Me, EventArgs.Empty)
        End If
    End Sub

End Class

Imports System.ComponentModel

''' <summary>How an MDI child is shown when its tab is picked.</summary>
Public Enum MdiChildWindowState
    Normal
    Maximized
End Enum

''' <summary>
''' A strip of tabs, one for each MDI child of the form it sits on; clicking a tab activates that
''' child, and the tab of the active child is drawn in the active colours.
''' </summary>
Public Class gMdiTabStrip
    Inherits FlowLayoutPanel
    Implements ISupportInitialize

    Public Enum eRenderMode
        Win7
        Office2003
    End Enum

    Private m_MdiParent As Form

    Public Sub New()
        Dock = DockStyle.Top
        Height = 26
        WrapContents = False
    End Sub

    Public Property ActiveTabColor As Color = SystemColors.ButtonFace
    Public Property ActiveTabFont As Font = SystemFonts.DefaultFont
    Public Property InactiveTabColor As Color = SystemColors.Control
    Public Property InactiveTabFont As Font = SystemFonts.DefaultFont
    Public Property MouseOverTabColor As Color = SystemColors.ControlLight
    Public Property MouseOverTabFont As Font = SystemFonts.DefaultFont
    Public Property MdiNewTabImage As Image
    Public Property MdiWindowState As MdiChildWindowState = MdiChildWindowState.Maximized
    Public Property NewTabToolTipText As String = String.Empty
    Public Property RenderMode As eRenderMode = eRenderMode.Win7

    ''' <summary>The tab of the active MDI child, or Nothing when there is none.</summary>
    Public ReadOnly Property ActiveTab As MdiTab
        Get
            For Each Tab As MdiTab In Controls
                If m_MdiParent IsNot Nothing AndAlso Tab.Form Is m_MdiParent.ActiveMdiChild Then Return Tab
            Next
            Return Nothing
        End Get
    End Property

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        MyBase.OnParentChanged(e)
        If m_MdiParent IsNot Nothing Then RemoveHandler m_MdiParent.MdiChildActivate, AddressOf MdiChildActivate
        m_MdiParent = TryCast(Parent, Form)
        If m_MdiParent IsNot Nothing Then AddHandler m_MdiParent.MdiChildActivate, AddressOf MdiChildActivate
    End Sub

    ''' <summary>Brings the tabs in line with the MDI children.</summary>
    Private Sub MdiChildActivate(ByVal sender As Object, ByVal e As EventArgs)
        Dim Children As Form() = m_MdiParent.MdiChildren
        For Each Tab As MdiTab In Controls.OfType(Of MdiTab).ToArray()
            If Array.IndexOf(Children, Tab.Form) < 0 OrElse Tab.Form.IsDisposed Then
                Controls.Remove(Tab)
                Tab.Dispose()
            End If
        Next
        For Each Child As Form In Children
            If Not Controls.OfType(Of MdiTab).Any(Function(t) t.Form Is Child) Then Controls.Add(New MdiTab(Me, Child))
        Next
        For Each Tab As MdiTab In Controls
            Tab.Text = Tab.Form.Text
            Dim IsActive As Boolean = Tab.Form Is m_MdiParent.ActiveMdiChild
            Tab.BackColor = If(IsActive, ActiveTabColor, InactiveTabColor)
            Tab.Font = If(IsActive, ActiveTabFont, InactiveTabFont)
        Next
    End Sub

    ''' <summary>The tab of one MDI child.</summary>
    Public Class MdiTab
        Inherits Button

        Private ReadOnly m_Strip As gMdiTabStrip

        Friend Sub New(ByVal Strip As gMdiTabStrip, ByVal Form As Form)
            m_Strip = Strip
            Me.Form = Form
            AutoSize = True
            FlatStyle = FlatStyle.Flat
            Text = Form.Text
        End Sub

        Public ReadOnly Property Form As Form

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Form.Activate()
            If m_Strip.MdiWindowState = MdiChildWindowState.Maximized Then Form.WindowState = FormWindowState.Maximized
        End Sub
    End Class

End Class

Imports System.Collections.ObjectModel

Namespace Controls

    ''' <summary>
    ''' Holds several gManagedPanels in one place and shows only the selected one, filling the
    ''' manager; the others are hidden.
    ''' </summary>
    Public Class gPanelManager
        Inherits Panel

        Private m_SelectedPanel As gManagedPanel

        Public Sub New()
            ManagedPanels = New gManagedPanelCollection(Me)
        End Sub

        Public ReadOnly Property ManagedPanels As gManagedPanelCollection

        Public Property SelectedPanel As gManagedPanel
            Get
                Return m_SelectedPanel
            End Get
            Set(ByVal value As gManagedPanel)
                If value IsNot Nothing AndAlso Not ManagedPanels.Contains(value) Then ManagedPanels.Add(value)
                m_SelectedPanel = value
                For Each Panel As gManagedPanel In ManagedPanels
                    Panel.Visible = Panel Is value
                Next
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A page of a gPanelManager.
    ''' </summary>
    Public Class gManagedPanel
        Inherits Panel

        Public Sub New()
            Dock = DockStyle.Fill
            AutoScroll = True
            Visible = False
        End Sub
    End Class

    ''' <summary>
    ''' The pages of a gPanelManager; adding or removing a page adds it to or removes it from the
    ''' manager's controls.
    ''' </summary>
    Public Class gManagedPanelCollection
        Inherits Collection(Of gManagedPanel)

        Private ReadOnly m_Owner As gPanelManager

        Friend Sub New(ByVal Owner As gPanelManager)
            m_Owner = Owner
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As gManagedPanel)
            MyBase.InsertItem(index, item)
            m_Owner.Controls.Add(item)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim item As gManagedPanel = Me(index)
            MyBase.RemoveItem(index)
            m_Owner.Controls.Remove(item)
            If m_Owner.SelectedPanel Is item Then m_Owner.SelectedPanel = Nothing
        End Sub

        ''' <summary>
        ''' Enumerates a copy, so a page can be removed while the pages are walked.
        ''' </summary>
        Public Shadows Function GetEnumerator() As IEnumerator(Of gManagedPanel)
            Return New List(Of gManagedPanel)(Me).GetEnumerator()
        End Function

    End Class

End Namespace

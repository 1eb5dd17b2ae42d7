''' <summary>
''' Wraps a single configurable setting: a path identifier, a flag saying whether it may be
''' configured, and an untyped value seeded by the constructor.
''' </summary>
Public Class cConfItem
    Public Property id As cPath = New cPath
    Public Property Configurable As Boolean = False

    Public Property Value As Object
        Get
            Return m_Val_obj
        End Get
        Set(value As Object)
            m_Val_obj = value
        End Set
    End Property

    Private m_Val_obj As Object


    Public Sub New(Default_value As Object)
        m_Val_obj = Default_value
    End Sub

End Class

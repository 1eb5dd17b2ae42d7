''' <summary>
''' A gradient progress bar: the part from Minimum to Value is filled with a gradient, and the
''' value is written over it. A Value past Maximum fills the whole bar.
''' </summary>
Public Class ProgressBar
    Inherits Control

    Private m_Value As Integer
    Private m_Minimum As Integer
    Private m_Maximum As Integer = 100

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        Size = New Size(100, 20)
    End Sub

    Public Property Minimum As Integer
        Get
            Return m_Minimum
        End Get
        Set(ByVal value As Integer)
            m_Minimum = value
            Invalidate()
        End Set
    End Property

    Public Property Maximum As Integer
        Get
            Return m_Maximum
        End Get
        Set(ByVal value As Integer)
            m_Maximum = value
            Invalidate()
        End Set
    End Property

    Public Property Value As Integer
        Get
            Return m_Value
        End Get
        Set(ByVal value As Integer)
            m_Value = value
            Invalidate()
        End Set
    End Property

    Public Property StartColor As Color = Color.LightGreen
    Public Property EndColor As Color = Color.Red

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.Clear(BackColor)
        Dim Span As Integer = Math.Max(1, m_Maximum - m_Minimum)
        Dim Filled As Integer = CInt(Math.Min(1.0, Math.Max(0.0, (m_Value - m_Minimum) / Span)) * (Width - 2))
        If Filled > 0 Then
            Using Brush As New Drawing2D.LinearGradientBrush(New Rectangle(1, 1, Width - 2, Height - 2), StartColor, EndColor, Drawing2D.LinearGradientMode.Horizontal)
                e.Graphics.FillRectangle(Brush, 1, 1, Filled, Height - 2)
            End Using
        End If
        ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        TextRenderer.DrawText(e.Graphics, m_Value.ToString(), Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
    End Sub

End Class

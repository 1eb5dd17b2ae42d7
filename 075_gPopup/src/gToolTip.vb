Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' A tooltip with a bold title over its text, shown in a gPopup beside a control: ShowTooltip
''' waits ShowDelay ms, shows it without taking the focus, and hides it again after DisplayTime ms.
''' </summary>
Public Class gToolTip
    Inherits System.ComponentModel.Component

    Private Const TEXT_MARGIN As Integer = 4

    Private WithEvents m_ShowTimer As New Timer
    Private WithEvents m_HideTimer As New Timer
    Private m_Popup As New gPopup
    Private m_Content As cTooltipContent
    Private m_Control As Control

    Public Property Tooltip_Title As String = String.Empty
    Public Property Tooltip_Text As String = String.Empty
    Public Property ShowDelay As Integer = 500
    Public Property DisplayTime As Integer = 5000
    Public Property Placement As gPopup.enumPlacement = gPopup.enumPlacement.BottomLeft
    Public Property UseFading As Boolean
    Public Property UseGradientBackground As Boolean
    Public Property Tag As Object

    Public Sub New()
        MyBase.New()
        m_Content = New cTooltipContent(Me)
    End Sub

    Public Sub ShowTooltip(ByVal Control As Control)
        HideTooltip()
        m_Control = Control
        m_ShowTimer.Interval = Math.Max(1, ShowDelay)
        m_ShowTimer.Start()
    End Sub

    Public Sub HideTooltip()
        m_ShowTimer.Stop()
        m_HideTimer.Stop()
        m_Popup.Hide()
    End Sub

    Private Sub m_ShowTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_ShowTimer.Tick
        m_ShowTimer.Stop()
        If m_Control Is Nothing OrElse m_Control.IsDisposed Then Return

        m_Content.Size = m_Content.Measure()
        With m_Popup
            .UserControl = m_Content
            .Parent = m_Control
            .HorizontalPlacement = Placement
            .UseFading = UseFading
            .ShowTooltip()
        End With
        If DisplayTime > 0 Then
            m_HideTimer.Interval = DisplayTime
            m_HideTimer.Start()
        End If
    End Sub

    Private Sub m_HideTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_HideTimer.Tick
        HideTooltip()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            HideTooltip()
            m_ShowTimer.Dispose()
            m_HideTimer.Dispose()
            m_Content.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>The control the popup hosts: it paints the title and the text.</summary>
    Private Class cTooltipContent
        Inherits Control

        Private m_Tooltip As gToolTip

        Public Sub New(ByVal Tooltip As gToolTip)
            m_Tooltip = Tooltip
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or _
                        ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            Me.BackColor = SystemColors.Info
            Me.ForeColor = SystemColors.InfoText
        End Sub

        Private ReadOnly Property TitleFont As Font
            Get
                Return New Font(Me.Font, FontStyle.Bold)
            End Get
        End Property

        Public Function Measure() As Size
            Dim title As Size = Size.Empty
            If Not String.IsNullOrEmpty(m_Tooltip.Tooltip_Title) Then
                title = TextRenderer.MeasureText(m_Tooltip.Tooltip_Title, TitleFont)
            End If
            Dim text As Size = TextRenderer.MeasureText(m_Tooltip.Tooltip_Text, Me.Font)
            Return New Size(Math.Max(title.Width, text.Width) + TEXT_MARGIN * 2, _
                            title.Height + text.Height + TEXT_MARGIN * 2)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If m_Tooltip.UseGradientBackground AndAlso Me.Width > 0 AndAlso Me.Height > 0 Then
                Using b As New LinearGradientBrush(Me.ClientRectangle, Color.White, Me.BackColor, 90.0F)
                    e.Graphics.FillRectangle(b, Me.ClientRectangle)
                End Using
            Else
                e.Graphics.Clear(Me.BackColor)
            End If

            Dim y As Integer = TEXT_MARGIN
            If Not String.IsNullOrEmpty(m_Tooltip.Tooltip_Title) Then
                TextRenderer.DrawText(e.Graphics, m_Tooltip.Tooltip_Title, TitleFont, New Point(TEXT_MARGIN, y), Me.ForeColor)
                y += TextRenderer.MeasureText(m_Tooltip.Tooltip_Title, TitleFont).Height
            End If
            TextRenderer.DrawText(e.Graphics, m_Tooltip.Tooltip_Text, Me.Font, New Point(TEXT_MARGIN, y), Me.ForeColor)
        End Sub
    End Class
End Class

' Provides design-time support for the two container controls, so child controls can be dropped
' into them on the design surface. Each designer creates a dashed pen in its constructor, casts
' and caches the designed control in Initialize, outlines it in OnPaintAdornments, and releases
' the pen in Dispose. The group box designer also stores the control's current height as its
' ExpandedHeight on every adornment paint.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing.Drawing2D


''' <summary>
''' Provides a custom designer for the gCollapsableGroupBox
''' </summary>
Public Class gCollapsableGroupBoxDesigner
    Inherits ParentControlDesigner

    Private m_borderPen As Pen
    Private m_control As gCollapsableGroupBox

    Public Sub New()

        m_borderPen = New Pen(Color.FromKnownColor(KnownColor.ControlDarkDark))

        m_borderPen.DashStyle = DashStyle.Dash

    End Sub

    Public Overrides Sub Initialize(ByVal component As IComponent)

        MyBase.Initialize(component)

        ' Must follow MyBase.Initialize, which supplies Me.Control; a component of another type
        ' makes DirectCast throw.
        m_control = DirectCast(Me.Control, gCollapsableGroupBox)

    End Sub

    Protected Overrides Sub OnPaintAdornments(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintAdornments(e)

        ' Subtracting 2 keeps the 1-pixel outline inside the client area, e.g. a 100x50 box is
        ' outlined from 0,0 to 98,48.
        e.Graphics.DrawRectangle(Me.m_borderPen, 0, 0, Me.m_control.Width - 2, Me.m_control.Height - 2)

        ' A height set by dragging in the designer thus becomes the height the box returns to when
        ' expanded.
        Me.m_control.ExpandedHeight = Me.m_control.Height

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Nulling the pen makes a repeated Dispose call skip it.
        If disposing AndAlso m_borderPen IsNot Nothing Then
            m_borderPen.Dispose()
            m_borderPen = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class


''' <summary>
''' Provides a custom designer for the gCollapsableGroupBoxList
''' </summary>
Public Class gCollapsableGroupBoxListDesigner
    Inherits ParentControlDesigner

    Private m_borderPen As Pen
    Private m_control As gCollapsableGroupBoxList

    Public Sub New()

        m_borderPen = New Pen(Color.FromKnownColor(KnownColor.ControlDarkDark))

        m_borderPen.DashStyle = DashStyle.Dash

    End Sub

    Public Overrides Sub Initialize(ByVal component As IComponent)

        MyBase.Initialize(component)

        m_control = DirectCast(Me.Control, gCollapsableGroupBoxList)

        m_control.AutoScroll = False

    End Sub

    Protected Overrides Sub OnPaintAdornments(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintAdornments(e)

        ' paint a dashed border around the container at design time
        e.Graphics.DrawRectangle(Me.m_borderPen, 0, 0, Me.m_control.Width - 2, Me.m_control.Height - 2)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso m_borderPen IsNot Nothing Then
            m_borderPen.Dispose()
            m_borderPen = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class

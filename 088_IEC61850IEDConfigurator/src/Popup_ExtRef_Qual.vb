' A user control hosted by a gPopup window that paints a diagonal gradient background when it
' loads, always agrees to close, and closes its host when Accept is clicked.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports gPopup

Public Class Popup_ExtRef_Qual
    Implements gPopup.gPopup.IPopupUserControl

    ''' <summary>
    ''' Stays Nothing until the host calls Set_popup_control_obj, so Accept_Click has nothing to
    ''' close before then.
    ''' </summary>
    Private m_Owner As gPopup.gPopup = Nothing

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub Popup_ExtRef_Qual_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The background is painted only once, at load, using the control's size at that moment.
        Dim tmp_bmp As New Bitmap(Me.Size.Width, Me.Size.Height, PixelFormat.Format32bppArgb)
        Dim gfx As Graphics = Graphics.FromImage(tmp_bmp)
        Dim rect As New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)
        Dim gBrush As New LinearGradientBrush(rect, _
                                  ProfessionalColors.ToolStripGradientEnd, _
                                  ProfessionalColors.ToolStripGradientBegin, _
                                  LinearGradientMode.ForwardDiagonal)
        gfx.FillRectangle(gBrush, rect)
        Me.BackgroundImage = tmp_bmp

        ' The bitmap is not disposed here because it stays in use as BackgroundImage.
        gBrush.Dispose()
        gfx.Dispose()


    End Sub

    Public Function AcceptPopupClosing() As Boolean Implements gPopup.gPopup.IPopupUserControl.AcceptPopupClosing
        ' Returns True unconditionally, so no input is checked before the popup closes.
        Return True
    End Function

    Public Sub Set_popup_control_obj(ByRef pObj As gPopup.gPopup) Implements gPopup.gPopup.IPopupUserControl.Set_popup_control_obj
        m_Owner = pObj
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles AcceptButton.Click
        If Not m_Owner Is Nothing Then m_Owner.Close()
    End Sub

End Class

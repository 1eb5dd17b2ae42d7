' A popup content control that shows the available transformations, one per line, in a text box
' and sizes itself to fit them. The list is read from the "plugins" folder beside the executing
' assembly when the control loads. Filling the box fires TextChanged, which measures the text and
' resizes the panel, the text box and the control's minimum size.
Imports gPopup

Public Class Popup_SclMng_Transformations
    Implements gPopup.gPopup.IPopupUserControl

    Private m_Owner As gPopup.gPopup = Nothing

    Private Sub Popup_SclMng_Transformations_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim transList As String() = CommonsLib.SclMngWrapper.Transformations.SclMngTransformationsHelper.GetAvailableTransformationsList(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & IO.Path.DirectorySeparatorChar & "plugins")   ' Return a list (one row for element)

        tbTransformations.Lines = transList
    End Sub

    Private Sub tbTransformations_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbTransformations.TextChanged
        ' Wrapped text is measured at the box's client width, with height capped at 1000. Example:
        ' text 200 wide and 40 high beside a 100 by 20 label gives a minimum size of 303 by 46.
        Dim s As Size = TextRenderer.MeasureText(tbTransformations.Text, tbTransformations.Font, New Size(tbTransformations.ClientSize.Width, 1000), TextFormatFlags.WordBreak)
        FlowLayoutPanel1.Height = s.Height
        FlowLayoutPanel1.Width = s.Width

        tbTransformations.Height = s.Height
        tbTransformations.Width = s.Width

        Dim offset As Integer = 3
        s.Width += lbAvailableTr.Width + (offset)
        s.Height = Math.Max(lbAvailableTr.Height, s.Height) + (2 * offset)
        MyBase.MinimumSize = s
    End Sub

    Public Sub Set_popup_control_obj(ByRef pObj As gPopup.gPopup) Implements gPopup.gPopup.IPopupUserControl.Set_popup_control_obj
        m_Owner = pObj
    End Sub

    Public Function AcceptPopupClosing() As Boolean Implements gPopup.gPopup.IPopupUserControl.AcceptPopupClosing
        ' Closing is never refused.
        Return True
    End Function

End Class

' Edits the minimum, maximum, deadband and unit multiplier of a measured value inside a gPopup
' owner, which it closes on accept or cancel. The constructor collapses one layout row according
' to the mode. Callers set Multipliers before SelectedMultiplier, because the setter only acts
' once the combo box has been enabled. Changing the multiplier rescales min and max by a power of
' ten. The Calc button opens a nested deadband popup, and a state flag makes AcceptPopupClosing
' refuse to close while that popup is involved.
Imports gPopup
Imports MCLLib

Public Class Popup_SetMeasValues

    Implements gPopup.gPopup.IPopupUserControl

    ''' <summary>
    ''' Each value doubles as a row index into tlp: Deadband_only (0) collapses row 0, Range_only
    ''' (1) collapses row 1, and Both collapses nothing.
    ''' </summary>
    Public Enum Mode
        Deadband_only
        Range_only
        Both
    End Enum

    ''' <summary>
    ''' Tracks the nested calculator popup: Showing is set before its ShowDialog and Shown after it
    ''' returns.
    ''' </summary>
    Private Enum Popup_state
        Not_shown
        Showing
        Shown
    End Enum

    Private m_Owner As gPopup.gPopup = Nothing
    Private m_ShowCalcPopup As Popup_state = Popup_state.Not_shown
    Private m_MultiplierEnum As cConf_DA.cEnumValues = Nothing
    Private m_LastMultiplier As String = String.Empty
    Private m_Cancelled As Boolean = False

    Public Sub New(EditMode As Mode)
        Me.InitializeComponent()
        If EditMode <> Mode.Both Then
            ' The row height is read before it is zeroed so the control can shrink by the same
            ' amount, e.g. a 40-pixel row on a 200-pixel control leaves 160.
            Dim ht As Single = Me.tlp.RowStyles(EditMode).Height
            Me.tlp.RowStyles(EditMode).SizeType = SizeType.Absolute
            Me.tlp.RowStyles(EditMode).Height = 0
            Me.Size = New Size(Me.Size.Width, CInt(Me.Size.Height - ht))
            Me.CalcButton.Enabled = (EditMode <> Mode.Deadband_only)
            Me.numDeadband.Visible = (EditMode <> Mode.Range_only)
            Me.CalcButton.Visible = (EditMode <> Mode.Deadband_only)
        End If

        ' The bounds are widened to the full Decimal range so the range setters and multiplier
        ' rescaling are not limited by the control's bounds.
        Me.numMin.Minimum = Decimal.MinValue
        Me.numMin.Maximum = Decimal.MaxValue
        Me.numMax.Minimum = Decimal.MinValue
        Me.numMax.Maximum = Decimal.MaxValue

        ' Until Multipliers is set, this placeholder is the only item.
        Me.cbxUnits.Items.Add(My.Resources.VALUE_NOT_CONFIGURABLE)
        Me.cbxUnits.SelectedItem = My.Resources.VALUE_NOT_CONFIGURABLE

    End Sub

    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return Me.m_Cancelled
        End Get
    End Property

    Public Property Multipliers() As cConf_DA.cEnumValues
        Get

            Return Me.m_MultiplierEnum
        End Get
        Set(value As cConf_DA.cEnumValues)
            Me.m_MultiplierEnum = value
            If value IsNot Nothing Then
                Me.cbxUnits.Items.Clear()
                ' This fills the list and enables the combo box, which both SelectedMultiplier
                ' accessors and the rescaling handler check.
                value.BuildForDisplay(Me.cbxUnits, True)
                Me.cbxUnits.Enabled = True
            End If
        End Set
    End Property

    'set the unit from the device
    Public Property SelectedMultiplier() As String
        Get
            Dim m As String = String.Empty
            ' Returns an empty string when the combo box is disabled or has no selection.
            If Me.cbxUnits.Enabled AndAlso Me.cbxUnits.SelectedItem IsNot Nothing Then
                m = Me.cbxUnits.SelectedItem.ToString
            End If

            Return m
        End Get
        Set(value As String)
            If Me.cbxUnits.Enabled Then
                Me.cbxUnits.SelectedItem = value
            End If
        End Set
    End Property

    Public Property Range_min As Single
        Get
            Dim f As Single = 0

            ' Falls back to 0 if the conversion throws.
            Try
                f = Convert.ToSingle(Me.numMin.Value)
            Catch
            End Try

            Return f
        End Get
        Set(ByVal value As Single)
            Me.numMin.Value = value
        End Set
    End Property
    Public Property Range_max As Single
        Get
            Dim f As Single = 0

            Try
                f = Convert.ToSingle(Me.numMax.Value)
            Catch
            End Try
            Return f
        End Get
        Set(ByVal value As Single)
            Me.numMax.Value = value
        End Set
    End Property

    Public Property Deadband As Integer
        Get
            Return Convert.ToInt32(Me.numDeadband.Value)
        End Get
        Set(ByVal value As Integer)
            ' Clamps the value to 0..100000, so 250000 is stored as 100000.
            If value < 0 Then
                value = 0
            End If
            If value > 100000 Then
                value = 100000
            End If
            Me.numDeadband.Value = value
        End Set
    End Property

    Private Sub Popup_deadband_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'start      background
        Dim BG As New Bitmap(Me.Size.Width, Me.Size.Height, Imaging.PixelFormat.Format32bppArgb)
        Dim gr As Graphics = Graphics.FromImage(BG)
        Dim bgRect As New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)
        Dim linGrBrush As New Drawing2D.LinearGradientBrush(bgRect, ProfessionalColors.ToolStripGradientEnd, ProfessionalColors.ToolStripGradientBegin, Drawing2D.LinearGradientMode.ForwardDiagonal)

        gr.FillRectangle(linGrBrush, bgRect)
        Me.BackgroundImage = BG
        gr.Dispose()
        linGrBrush.Dispose()
        'end        background
    End Sub

    Public Function AcceptPopupClosing() As Boolean Implements gPopup.gPopup.IPopupUserControl.AcceptPopupClosing
        Dim bClosing As Boolean
        ' Closing is refused while the nested popup is Showing or Shown. Shown is reset to
        ' Not_shown, so exactly one close request after the calculator returns is refused and the
        ' next one is accepted.
        If Me.m_ShowCalcPopup <> Popup_state.Not_shown Then
            If Me.m_ShowCalcPopup = Popup_state.Shown Then
                Me.m_ShowCalcPopup = Popup_state.Not_shown
            End If
            bClosing = False
        Else
            bClosing = True
        End If
        Return bClosing
    End Function

    Public Sub Set_popup_control_obj(ByRef pObj As gPopup.gPopup) Implements gPopup.gPopup.IPopupUserControl.Set_popup_control_obj
        Me.m_Owner = pObj
    End Sub

    Private Sub Accept_Click(sender As System.Object, e As System.EventArgs) Handles AcceptButton.Click
        If Me.m_Owner IsNot Nothing Then
            Me.m_Owner.Close()
        End If
    End Sub

    Private Sub Cancel_Click(sender As System.Object, e As System.EventArgs) Handles CancelButton.Click
        ' The flag is set first, then the accept path is reused to close the owner, so Cancelled
        ' stays True afterwards.
        Me.m_Cancelled = True
        Me.AcceptButton.PerformClick()
    End Sub

    Private Sub CalcButton_Click(sender As System.Object, e As System.EventArgs) Handles CalcButton.Click

        ' Set before ShowDialog so that AcceptPopupClosing refuses to close this popup while the
        ' nested dialog is open.
        Me.m_ShowCalcPopup = Popup_state.Showing
        Dim pop As New Popup_CalcDeadband()
        Dim pp As New gPopup.gPopup(pop, sender)
        pp.AnimationSpeed = 0
        pp.UseFading = True
        pp.ShowShadow = True
        pp.HorizontalPlacement = gPopup.gPopup.enumPlacement.Right

        ' The calculator gets the current unit and values; any deadband it returns is only copied
        ' back if it was not cancelled.
        pop.Multiplier = Me.numMin.Units
        pop.Range_min = Convert.ToSingle(Me.numMin.Value)
        pop.Range_max = Convert.ToSingle(Me.numMax.Value)
        pop.Deadband = Convert.ToUInt32(Me.numDeadband.Value)

        pp.ShowDialog()
        If pop.Cancelled = False Then
            Me.numDeadband.Value = pop.Deadband
        End If
        Me.m_ShowCalcPopup = Popup_state.Shown

    End Sub

    ''' <summary>
    ''' Records the selection before the user picks a new one, so SelectedIndexChanged knows the
    ''' previous multiplier.
    ''' </summary>
    Private Sub Multiplier_DropDown(sender As System.Object, e As System.EventArgs) Handles cbxUnits.DropDown
        If Me.cbxUnits.SelectedItem IsNot Nothing Then
            Me.m_LastMultiplier = CStr(Me.cbxUnits.SelectedItem) ' cld be, eg. "milli", a name we  can display
        Else
            Me.m_LastMultiplier = String.Empty
        End If
    End Sub
    Private Sub Multiplier_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbxUnits.SelectedIndexChanged
        If Me.cbxUnits.Enabled AndAlso Me.cbxUnits.SelectedItem IsNot Nothing Then
            Me.numMin.Units = String.Empty
            Me.numMax.Units = String.Empty
            ' Relies on Multipliers having been set. The ordinal is used as a power-of-ten
            ' exponent, and its tag supplies the unit text.
            Dim i As Integer = Me.m_MultiplierEnum.GetOrdinal(Me.cbxUnits.SelectedItem.ToString)
            Dim Unit As String = Me.m_MultiplierEnum.GetTag(i)
            Me.numMin.Units = Unit
            Me.numMax.Units = Unit
            Dim iFrom As Integer = 0 - i ' to get it all back to the basic units
            Dim iLast As Integer = 0
            ' With no previous multiplier recorded, the previous exponent counts as 0.
            If Not String.IsNullOrEmpty(Me.m_LastMultiplier) Then
                iLast = Me.m_MultiplierEnum.GetOrdinal(Me.m_LastMultiplier)
            End If
            ' The values are multiplied by 10^(iLast - i). For example, going from ordinal 0 to
            ' ordinal 3 turns a min of 5000 into 5000 × 10^0 × 10^-3 = 5.
            If iFrom <> 0 - iLast Then
                'need to calculate new values if resolution differs
                Dim dMin As Double = Convert.ToDouble(Me.numMin.Value)
                Dim dMax As Double = Convert.ToDouble(Me.numMax.Value)
                dMin *= 10 ^ iLast 'bring it back to basic units
                dMin *= 10 ^ iFrom  'only diff is what we put on
                dMax *= 10 ^ iLast
                dMax *= 10 ^ iFrom
                Me.numMin.Units = Unit
                Me.numMax.Units = Unit
                Me.numMin.Value = dMin
                Me.numMin.Refresh()
                Me.numMax.Value = dMax
                Me.numMax.Refresh()
            End If
        End If

    End Sub

End Class

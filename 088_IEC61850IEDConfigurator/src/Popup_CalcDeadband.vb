#Region "Imports"

Imports gPopup

#End Region

Public Class Popup_CalcDeadband

    Implements gPopup.gPopup.IPopupUserControl

#Region "Members"

    Private m_Owner As gPopup.gPopup = Nothing

    'Deadband (note only accessible to callers via the Get/Let)
    Private m_Deadband As UInt32 = 0

    'Multiplier/units for measured values
    Private m_Multiplier As String = String.Empty

    'Cancelled
    Private m_Cancelled As Boolean = False

#End Region

#Region "Windows Form Designer generated code"

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Cancelled() As Boolean
        Get
            Cancelled = m_Cancelled
        End Get
    End Property

    Public Property Deadband() As UInt32
        Get
            Deadband = m_Deadband
        End Get
        Set(ByVal value As UInt32)

            ' Setting numPct raises ValueChanged, which runs Calculate_deadband and rewrites
            ' m_Deadband from whichever mode is checked.
            m_Deadband = value

            'Update percentage value
            numPct.Value = CDec(value / 1000!)

            'Update absolute value
            Dim lRange As Single = Range_min

            'Get range difference
            Dim lDiff As Single = Range_max - lRange

            'Prevent div by zero
            If lDiff <= 0 Then lDiff = 100000!

            ' An absolute value outside numAbs Minimum or Maximum throws; it is swallowed and the
            ' previous value stays.
            Try

                'Update absolute value
                numAbs.Value = CDec(value / (100000! / lDiff))

            Catch
            End Try

        End Set
    End Property

    Public Property Range_min() As Single
        Get

            Range_min = 0

            Try
                ' Label text such as the initial "--" does not convert, so the getter returns 0.
                Range_min = Range_no_multiplier(lblMin)
            Catch
            End Try

        End Get
        Set(ByVal value As Single)

            Format_value(lblMin, value)
            Validate_range(value, Me.Range_max)

        End Set
    End Property

    Public Property Range_max() As Single
        Get

            Range_max = 0

            Try
                Range_max = Range_no_multiplier(lblMax)
            Catch
            End Try

        End Get
        Set(ByVal value As Single)

            Format_value(lblMax, value)
            Validate_range(Me.Range_min, value)
            Calculate_abs_increment(value)

        End Set
    End Property

    ''' <summary>
    ''' Multiplier/units for the measured value... use the text representation for possible future string-based units.
    ''' </summary>
    Public Property Multiplier() As String
        Get
            Multiplier = m_Multiplier
        End Get
        Set(ByVal value As String)

            'Because Range_min and Range_max get formatted to include units, they need to be saved
            Dim fMin As Single = Me.Range_min
            ' Both ranges must be read before m_Multiplier changes, because the getters strip the
            ' current suffix from the label text.
            Dim fMax As Single = Me.Range_max

            'Save value
            m_Multiplier = value

            'Assign to absolute change numeric control
            numAbs.Units = value

            'Force each to reformat value with units
            Format_value(lblMin, fMin)
            Format_value(lblMax, fMax)

        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' Paint the background to look like a MenuStrip.
    ''' </summary>
    Private Sub Popup_deadband_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' The bitmap stays assigned as the background image, so it must not be disposed here.
        Dim backBuf As New Bitmap(Me.Size.Width, Me.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(backBuf)
        Dim r As New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)
        Dim b As New Drawing2D.LinearGradientBrush(r, System.Windows.Forms.ProfessionalColors.ToolStripGradientEnd, System.Windows.Forms.ProfessionalColors.ToolStripGradientBegin, Drawing2D.LinearGradientMode.ForwardDiagonal)

        g.FillRectangle(b, r)
        Me.BackgroundImage = backBuf
        g.Dispose()
        b.Dispose()

        ' The designer text "*" is cleared; the label only anchors the error icon for an invalid
        ' range.
        lblEP.Text = String.Empty

    End Sub

    ''' <summary>
    ''' Validates before closing
    ''' </summary>
    Public Function AcceptPopupClosing() As Boolean Implements gPopup.gPopup.IPopupUserControl.AcceptPopupClosing

        ' Closing is never blocked, even while the range is flagged invalid.
        Return True

    End Function

    ''' <summary>
    ''' Give the control (sub-class) access to all of the methods of the Owner object... Show and Close.
    ''' </summary>
    Public Sub Set_popup_control_obj(ByRef pObj As gPopup.gPopup) Implements gPopup.gPopup.IPopupUserControl.Set_popup_control_obj

        m_Owner = pObj

    End Sub

    ''' <summary>
    ''' Close the popup.
    ''' </summary>
    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AcceptButton.Click

        If m_Owner IsNot Nothing Then m_Owner.Close()

    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles CancelButton.Click

        ' The flag is never cleared in this class, so Cancelled stays True for the life of the
        ' control.
        m_Cancelled = True
        ' Cancelling closes through the Accept path, so the owner is closed the same way in both
        ' cases.
        AcceptButton.PerformClick()

    End Sub

    ''' <summary>
    ''' Change the mode
    ''' </summary>
    Private Sub rdoPct_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoPct.CheckedChanged

        ' Checking rdoAbs unchecks rdoPct in the same group and raises this event, so this one
        ' handler covers both modes.
        If rdoPct.Checked Then

            numPct.Enabled = True
            lblPct.Enabled = True

            lblMaxCaption.Enabled = False
            lblMax.Enabled = False
            lblMinCaption.Enabled = False
            lblMin.Enabled = False
            lblChangeCaption.Enabled = False
            numAbs.Enabled = False
            lblEP.Visible = False

        Else

            numPct.Enabled = False
            lblPct.Enabled = False

            lblMaxCaption.Enabled = True
            lblMax.Enabled = True
            lblMinCaption.Enabled = True
            lblMin.Enabled = True
            lblChangeCaption.Enabled = True
            numAbs.Enabled = True
            lblEP.Visible = True

        End If

        'Re-calculate the deadband value
        Calculate_deadband()

    End Sub

    ''' <summary>
    ''' Recalculate the deadband value.
    ''' </summary>
    Private Sub numXXXX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numPct.ValueChanged, numAbs.ValueChanged

        Calculate_deadband()

    End Sub

    ''' <summary>
    ''' Update the status text.
    ''' </summary>
    Private Sub Calculate_deadband()

        ' In absolute mode the stored value is scaled to 0..100000 across the range. For example,
        ' range 0..500 with change 25 gives (100000 / 500) * 25 = 5000.
        If rdoAbs.Checked Then

            Dim lRange As Single = Range_min

            'Get range difference
            Dim lDiff As Single = Range_max - lRange

            'Prevent div by zero
            If lDiff <= 0 Then lDiff = 100000!

            'Calculate deadband value
            m_Deadband = CUInt((100000! / lDiff) * Convert.ToSingle(numAbs.Value))

        Else

            'Force UInt32
            m_Deadband = Convert.ToUInt32(numPct.Value * 1000S)

        End If

        'Prevent invalid values
        If m_Deadband > 100000 Then m_Deadband = 100000

        'Update status control
        Refresh_status()

    End Sub

    Private Sub Refresh_status()

        ' The resource text carries a "%d" placeholder for the stored value.
        lblStatus.Text = My.Resources.STATUS_ACTUAL_DB_VAL.Replace("%d", m_Deadband.ToString)

    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Format the value and add the multiplier.
    ''' </summary>
    ''' <param name="Ctl">Values are assigned to Text property.</param>
    ''' <param name="Value">The value without multiplier.</param>
    Private Sub Format_value(ByRef Ctl As Label, ByVal Value As Single)

        ' For example, 250 shows as "250.0" and 5 as "5.000".
        Dim lFormat As String = "0"

        If Value < 1000! Then lFormat = "0.0"
        If Value < 100! Then lFormat = "0.00"
        If Value < 10! Then lFormat = "0.000"
        ' Negative values fall through every threshold and get nine decimals.
        If Value < 0.01 Then lFormat = "0.000000"
        If Value < 0.00001 Then lFormat = "0.000000000"

        Ctl.Text = Value.ToString(lFormat) + " " + m_Multiplier

    End Sub

    ''' <summary>
    ''' Validate the range boundaries... ensure values are not the same, and max is larger than min.
    ''' Set the maximum/limit/clamp for the "change" one-change textbox.
    ''' </summary>
    ''' <param name="Min">Lower range.</param>
    ''' <param name="Max">Upper range.</param>
    Private Sub Validate_range(ByVal Min As Single, ByVal Max As Single)

        'Clear any previous errors
        TheEP.Clear()

        'Check validity
        If Min = Max Or Max < Min Then

            'Set error
            TheEP.SetError(lblEP, My.Resources.WARNING_INVALID_MEAS_RANGE)

            'Set max limit
            numAbs.Maximum = CDec(100000)

        Else

            'Set max limit
            numAbs.Maximum = CDec(100000! / (100000! / (Max - Min)))

        End If

    End Sub

    ''' <summary>
    ''' Returns the Text property without 'm_Multiplier'.
    ''' </summary>
    Private Function Range_no_multiplier(ByVal Ctl As Label) As String

        If Not String.IsNullOrEmpty(m_Multiplier) Then

            If Ctl.Text.EndsWith(m_Multiplier) Then
                Range_no_multiplier = Ctl.Text.Substring(0, Ctl.Text.IndexOf(m_Multiplier))
            Else
                Range_no_multiplier = Ctl.Text
            End If

        Else
            Range_no_multiplier = Ctl.Text
        End If

    End Function

    ''' <summary>
    ''' Set and incerement/decremeent value that supplies resolution when the percentage range is reduced.
    ''' </summary>
    Private Sub Calculate_abs_increment(ByVal Limits As Single)

        ' The step follows the range maximum only: below 1 it is 0.1 and below 0.1 it is 0.001.
        numAbs.Increment = 1

        If Limits < 1.0 Then numAbs.Increment = 0.1D
        If Limits < 0.1 Then numAbs.Increment = 0.001D

    End Sub

#End Region

End Class

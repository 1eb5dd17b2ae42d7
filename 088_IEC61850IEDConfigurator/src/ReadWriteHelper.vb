''' <summary>
''' Moves values between the editor's number boxes and the configuration, and switches text boxes
''' to editable.
''' </summary>
Public Module ReadWriteHelper

    ''' <summary>Converts a value on its way between a number box and the configuration.</summary>
    Public Delegate Function ValueConverter(ByVal Value As Decimal) As Decimal

    Private m_DataChanged As Action(Of Boolean)

    ''' <summary>Names the editor's sub that marks its data as changed.</summary>
    Public Sub SetDataChangedDelegate(ByVal DataChanged As Action(Of Boolean))
        m_DataChanged = DataChanged
    End Sub

    ''' <summary>
    ''' Reads the number box into Value, through Converter when one is given. Unless KeepFraction
    ''' is set, the value is rounded to a whole number. A value that differs from the one held
    ''' marks the data as changed.
    ''' </summary>
    Public Sub ReadNumberValue(Of T)(ByVal Box As NumericUpDown, ByRef Value As T, Optional ByVal Converter As ValueConverter = Nothing, Optional ByVal KeepFraction As Boolean = False)
        Dim Number As Decimal = Box.Value
        If Converter IsNot Nothing Then Number = Converter(Number)
        If Not KeepFraction Then Number = Decimal.Round(Number, MidpointRounding.AwayFromZero)
        Dim Target As Type = If(Nullable.GetUnderlyingType(GetType(T)), GetType(T))
        Dim NewValue As T = CType(Convert.ChangeType(Number, Target, Globalization.CultureInfo.InvariantCulture), T)
        If Not Equals(NewValue, Value) AndAlso m_DataChanged IsNot Nothing Then m_DataChanged(True)
        Value = NewValue
    End Sub

    ''' <summary>
    ''' Shows Value in the number box, through Converter when one is given, held within the box's
    ''' limits.
    ''' </summary>
    Public Sub WriteNumberValue(ByVal Box As NumericUpDown, ByVal Value As Object, Optional ByVal Converter As ValueConverter = Nothing)
        Dim Number As Decimal = Convert.ToDecimal(Value, Globalization.CultureInfo.InvariantCulture)
        If Converter IsNot Nothing Then Number = Converter(Number)
        Box.Value = Math.Min(Box.Maximum, Math.Max(Box.Minimum, Number))
    End Sub

    ''' <summary>Makes a text box editable (the reverse of the editor's SetTextBox_NonEdit).</summary>
    Public Sub SetTextBox_Edit(ByVal Box As TextBox)
        Box.ReadOnly = False
        Box.BackColor = SystemColors.Window
        Box.ForeColor = SystemColors.WindowText
        Box.TabStop = True
    End Sub

End Module

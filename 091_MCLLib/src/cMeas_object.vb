''' <summary>Stores configurable measurement properties.</summary>

<Serializable>
Public Class cMeas_object
    Inherits cDeepCopy
    Implements System.IComparable(Of cMeas_object)
    Implements ICloneable

    ''' <summary>Measurement name.</summary>
    Public Name As String = String.Empty

    ''' <summary>Measurement logical device name.</summary>
    Public LD_inst As String = String.Empty

    ''' <summary>Measurement logical node name.</summary>
    Public LN_inst As String = String.Empty

    ''' <summary>Measurement deadband configurable data attribute.</summary>
    Public Deadband As New cConf_DA

    ''' <summary>Minimum measurement range configurable data attribute.</summary>
    Public Range_min As New cConf_DA

    ''' <summary>Minimum measurement range configurable data attribute indicating whether the measurement range minimum limit is inclusive.</summary>
    Public min_limit As String = String.Empty

    ''' <summary>Maximum measurement range configurable data attribute.</summary>
    Public Range_max As New cConf_DA

    ''' <summary>Maximum measurement range configurable data attribute indicating whether the measurement range maximum limit is inclusive.</summary>
    Public max_limit As String = String.Empty

    ''' <summary>Measurement multiplier configurable data attribute.</summary>
    Public Multiplier As New cConf_DA


    ''' <summary>Returns the ICD FILE LD/LN location which the controllable measurement data object is configured under.</summary>
    Public ReadOnly Property SCL_Location() As String
        Get
            ' The "LD\LN" prefix of SCL_Name, shared by all measurements under one logical node.
            Return LD_inst & "\" & LN_inst
        End Get
    End Property

    ''' <summary>Returns the full SCL name of the controllable measurement data object.</summary>
    Public ReadOnly Property SCL_Name() As String
        Get
            ' Backslash path, e.g. "MEAS\MMXU1\PhV"; CompareTo sorts on this value.
            Return LD_inst & "\" & LN_inst & "\" & Name
        End Get
    End Property

    ''' <summary>Returns the controllable measurement data object's MMS name.</summary>
    Public ReadOnly Property MMS_Name() As String
        Get
            ' "$CF$" takes the place of the "$CO$" used by controls, e.g. LD "MEAS", LN "MMXU1",
            ' Name "PhV" gives "MEAS/MMXU1$CF$PhV".
            Return LD_inst & "/" & LN_inst & "$CF$" & Name
        End Get
    End Property

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function

    ''' <summary>Compare configurable analogue inputs by name.</summary>
    Public Function CompareTo(other As cMeas_object) As Integer Implements IComparable(Of cMeas_object).CompareTo
        ' Orders by the whole backslash-joined SCL_Name using culture-sensitive String.CompareTo.
        ' other must not be Nothing, because its SCL_Name is read directly.
        Return Me.SCL_Name.CompareTo(other.SCL_Name)
    End Function

End Class

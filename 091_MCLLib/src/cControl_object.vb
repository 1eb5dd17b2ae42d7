''' <summary>Stores Control properties.</summary>

<Serializable>
Public Class cControl_object
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>Control name.</summary>
    Public Name As String = String.Empty

    ''' <summary>Control logical device name.</summary>
    Public LD_inst As String = String.Empty

    ''' <summary>Control logical node name.</summary>
    Public LN_inst As String = String.Empty

    ''' <summary>Control model configurable data attribute.</summary>
    Public ctlModel As New cConf_DA

    ''' <summary>Select-Before-Operate (SBO) timeout data attribute.</summary>
    Public sboTimeout As New cConf_DA


    ''' <summary>Returns the ICD FILE LD/LN location which the control data object is configured under.</summary>
    Public ReadOnly Property SCL_Location() As String
        Get
            Return LD_inst & "\" & LN_inst
        End Get
    End Property

    ''' <summary>Returns the full SCL name of the control data object.</summary>
    Public ReadOnly Property SCL_Name() As String
        Get
            ' Backslash path used for SCL lookups, e.g. "CTRL\CSWI1\Pos", unlike the '$'-separated
            ' MMS_Name.
            Return LD_inst & "\" & LN_inst & "\" & Name
        End Get
    End Property

    ''' <summary>Returns the control data object's MMS name.</summary>
    Public ReadOnly Property MMS_Name() As String
        Get
            ' MMS form uses '/' after the LD and "$CO$" before the name, e.g. LD "CTRL", LN
            ' "CSWI1", Name "Pos" gives "CTRL/CSWI1$CO$Pos".
            Return LD_inst & "/" & LN_inst & "$CO$" & Name
        End Get
    End Property

    ''' <summary>Control data object attributes cannot be changed.</summary>
    Public ReadOnly Property [ReadOnly]() As Boolean
        Get
            ' True only when both attributes are non-configurable; a single configurable attribute
            ' is enough to make the object editable.
            Return ctlModel.Is_configurable = False AndAlso sboTimeout.Is_configurable = False
        End Get
    End Property

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

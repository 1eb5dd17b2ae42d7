''' <summary>Defines control configurations which are exposed in the ICD file.</summary>

<Serializable>
Public Class cControl_Configurations
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>Definitions of control data objects.</summary>
    Public Definitions() As cControl_object = {}

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Cloning is delegated to cDeepCopy; Definitions is an empty array, not Nothing, on a new
        ' instance.
        Return CreateDeepClone()
    End Function
End Class

''' <summary>Defines configurable data attribute configurations which are exposed in the ICD file.</summary>

<Serializable>
Public Class cConfDA_configurations
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>Definitions of configurable data attributes.</summary>
    Public Definitions() As cConf_DA = {}

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Cloning is delegated to cDeepCopy; Definitions is an empty array, not Nothing, on a new
        ' instance.
        Return CreateDeepClone()
    End Function
End Class

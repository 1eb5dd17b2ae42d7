''' <summary>Defines report control block configurations which are exposed in the ICD file.</summary>

<Serializable>
Public Class cRCB_Configurations
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>Configurations can be changed.</summary>
    Public Are_configurable As Boolean = False

    ''' <summary>Definitions of report control blocks.</summary>
    Public Definitions() As cReport_Control_Block = {}

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Cloning is delegated to the inherited cDeepCopy.CreateDeepClone; this class adds no
        ' copying logic of its own for Definitions.
        Return CreateDeepClone()
    End Function

End Class

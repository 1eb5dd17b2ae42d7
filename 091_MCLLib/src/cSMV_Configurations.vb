''' <summary>Defines sampled value configurations which are exposed in the ICD file.</summary>

<Serializable>
Public Class cSMV_Configurations
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>Configurations can be changed.</summary>
    Public Are_configurable As Boolean = False

    ''' <summary>Definitions of sampled value subsription FCDAs.</summary>
    Public Definitions() As cSample_Value_Subscribing = {}

    ''' <summary>
    ''' Merging unit stream definitions, held apart from the FCDA subscriptions in Definitions;
    ''' empty, not Nothing, on a new instance.
    ''' </summary>
    Public MUDefinitions() As cMU_Definition = {}

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

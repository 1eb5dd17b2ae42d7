''' <summary>Stores merging unit stream definition properties.</summary>

<Serializable>
Public Class cMU_Definition
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>Merging unit type.</summary>
    Public Type As String = String.Empty

    ''' <summary>Multicast MAC address of the sampled value stream.</summary>
    Public MacAddress As String = "01-0C-CD-04-00-01"

    ''' <summary>Application identifier of the sampled value stream.</summary>
    Public ApplicationId As UInteger = 0

    ''' <summary>Sampled value stream identifier.</summary>
    Public SMVIdentifier As String = String.Empty

    ''' <summary>Configuration revision of the sampled value stream.</summary>
    Public ConfigurationRevision As Decimal = 0D

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Cloning is delegated to cDeepCopy. A new instance starts with MacAddress
        ' "01-0C-CD-04-00-01", ApplicationId 0 and ConfigurationRevision 0 until the caller sets
        ' them.
        Return CreateDeepClone()
    End Function
End Class

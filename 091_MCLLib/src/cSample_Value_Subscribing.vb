''' <summary>Stores Sampled Value subscription properties: a subset of SCL FCDA element class properties.</summary>

<Serializable>
Public Class cSample_Value_Subscribing
    Inherits cDeepCopy
    Implements ICloneable

#Region "FCDA"
    ''' <summary>Internal address.</summary>
    Public IntAddr As String = String.Empty

    ''' <summary>Service type (e.g. SmpVal).</summary>
    Public ServiceType As String = String.Empty

    ''' <summary>Description.</summary>
    Public Desc As String = String.Empty

    ''' <summary>FCDA IED name.</summary>
    Public IedName As String = String.Empty

    ''' <summary>FCDA logical device name.</summary>
    Public LdInst As String = String.Empty

    ''' <summary>FCDA logical node class name.</summary>
    Public LnClass As String = String.Empty

    ''' <summary>FCDA logical node name.</summary>
    Public LnInst As String = String.Empty

    ''' <summary>FCDA data object name.</summary>
    Public DoName As String = String.Empty

    ''' <summary>FCDA data attribute name.</summary>
    Public DaName As String = String.Empty

    ''' <summary>Subscribed to report control block name.</summary>
    Public SrcCBName As String = String.Empty


    ''' <summary>Sampled value name (MCL-specific).</summary>
    Public Name As String = String.Empty

    ''' <summary>Sampled value channel index (MCL-specific).</summary>
    Public ChannelIndex As String = String.Empty

    ''' <summary>Sampled value group (MCL-specific).</summary>
    Public ElementGroup As String = String.Empty

    ''' <summary>Sampled value MU number (MCL-specific).</summary>
    Public MuNumber As Integer = 0

    ''' <summary>Sampled value channel index (MCL-specific).</summary>
    Public Index As Integer = 0

    ''' <summary>Sampled value component number (MCL-specific).</summary>
    Public ExtCompNum As Integer = 0

    ''' <summary>Sampled value operator associated with the component (MCL-specific).</summary>
    Public Operation As Integer = 0


    ''' <summary>Sampled value MU number when MCL uses Extended sampled values (0 to 200+), to represent 14 binary status points per logical node.</summary>
    Public Extended_MU As Integer = 0


    ''' <summary>Sampled value channel index when MCL uses Extended sampled values (0 to 199), to represent 14 binary status points per logical node.</summary>
    Public Extended_Index As Integer = 0

    ''' <summary>Sampled value radio index (for transformer functions i.e. IEDFUNC_ZCIA, IEDFUNC_ZMIA) (MCL-specific).</summary>
    Public TransformerRadioIndex As String = String.Empty


    ''' <summary>Check synchronization option (for 61869 compliant merging units).</summary>
    Public CheckSynchronization As String = String.Empty

    ''' <summary>Sampled value stream functionally configured.</summary>
    Public Configured As String = String.Empty


#End Region

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Cloning is delegated to cDeepCopy. Every field here is a String defaulting to
        ' String.Empty or an Integer defaulting to 0, so a new instance has no Nothing field until
        ' one is assigned. Extended_MU and Extended_Index are plain fields with no range check on
        ' assignment.
        Return CreateDeepClone()
    End Function
End Class

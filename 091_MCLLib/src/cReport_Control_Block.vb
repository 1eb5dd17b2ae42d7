''' <summary>Stores report control block properties.</summary>

<Serializable>
Public Class cReport_Control_Block
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>Used for IEC 61850 Edition 2 control block cloning.</summary>
    Public OrgName_ed2 As String = String.Empty

    ''' <summary>Control block name.</summary>
    Public Name As String = String.Empty

    ''' <summary>Control block logical device name.</summary>
    Public LD_inst As String = String.Empty

    ''' <summary>Control block logical node name.</summary>
    Public LN_inst As String = String.Empty

    ''' <summary>Control block buffer time (milliseconds).</summary>
    Public BufTime As System.Nullable(Of UInt32)

    ''' <summary>Control block integrity period (milliseconds).</summary>
    Public IntgPd As System.Nullable(Of UInt32)

    ''' <summary>Control block report ID.</summary>
    Public Report_id As String = String.Empty

    ''' <summary>Control block data set; fully qualified descriptor variable name.</summary>
    Public Dataset As String = String.Empty

    ''' <summary>Control block configuration revision.</summary>
    Public ConfRev As UInt32 = 0

    ''' <summary>Control block is BRCB(True) or URCB(False).</summary>
    Public Buffered As Boolean = False 

    ''' <summary>Control block description.</summary>
    Public Description As String = String.Empty


    ''' <summary>Control block trigger options (e.g. "bit-mapped" as per PIXIT).</summary>
    Public Trigger_options As New cReport_Trig_ops()

    ''' <summary>Control block reporting configuration.</summary>
    Public Option_fields As New cReport_Opt_fields()

    ''' <summary>Control block re-enabling options (for IEC 61850 Edition 2).</summary>
    Public RptEnabled_ed2 As New cReport_RptEnabled_Ed2()

    ''' <summary>Report control block is configured to have a single client, e.g. an substaion automation system (SAS). False (default) if BRCB.</summary>
    Public bSingleClient As Boolean = False

    ''' <summary>Allows instances of this class to be serialised.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Cloning is delegated to cDeepCopy, including the trigger, option-field and RptEnabled
        ' objects that this block holds by reference.
        Return CreateDeepClone()
    End Function

    ''' <summary>Returns the full SCL name of the report control block.</summary>
    Public ReadOnly Property SCL_Name() As String
        Get
            ' Backslash-joined path, e.g. LD_inst "LD0", LN_inst "LLN0", Name "brcb01" gives
            ' "LD0\LLN0\brcb01"; empty parts still keep their separators.
            Return LD_inst & "\" & LN_inst & "\" & Name
        End Get
    End Property

    ''' <summary>Returns the full SCL original name (for IEC 61850 Edition 2 clones) of the report control block. This will be different from SCL_Name if the report control block is a clone.</summary>
    Public ReadOnly Property SCL_OrgName_ed2() As String
        Get
            ' Same layout as SCL_Name with OrgName_ed2 in place of Name, so the two are equal
            ' exactly when OrgName_ed2 equals Name.
            Return LD_inst & "\" & LN_inst & "\" & OrgName_ed2
        End Get
    End Property

    ''' <summary>Returns the ICD FILE LD/LN location which the report control block is configured under.</summary>
    Public ReadOnly Property SCL_ControlBlock_Location() As String
        Get
            ' SCL_Name without the block name; every block under one LD/LN shares this value.
            Return LD_inst & "\" & LN_inst
        End Get
    End Property

End Class

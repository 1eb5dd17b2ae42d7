Imports CIDLib.SCL_DATA_MODEL
Namespace Global.CIDLib
''' <summary>
''' Shared limits, names and per-field patterns used when building and checking configured files.
''' </summary>
Public Class cConstants
    'Constants
    Public Const FILE_ID_SIZE As UInt32 = 28
    ''' <summary>
    ''' The RCB and GCB name limits pair up as minimum and maximum lengths, so any name from 1 to 30
    ''' characters meets both RCB limits and any from 1 to 32 meets both GCB limits.
    ''' </summary>
    Public Const RCB_NAME_MIN_LENGTH_ED2 As UInt32 = 1
    Public Const GCB_NAME_MIN_LENGTH_ED2 As UInt32 = 1
    ''' <summary>
    ''' The RCB maximum is two characters shorter than the GCB maximum, so the two cannot share one
    ''' constant.
    ''' </summary>
    Public Const RCB_NAME_MAX_LENGTH_ED2 As UInt32 = 30
    Public Const GCB_NAME_MAX_LENGTH_ED2 As UInt32 = 32
    ''' <summary>
    ''' Validate_IED_Name rejects longer IED names.
    ''' </summary>
    Public Const IED_NAME_MAX_LENGTH_ED2 As UInt32 = 52
    ''' <summary>
    ''' These names are used as exact strings, so a change in spelling or case changes every name
    ''' built from them.
    ''' </summary>
    Public Const MAPPED_ANA_IN_LN As String = "GosGGIO3"
    Public Const MAPPED_DO As String = "InRef"
    Public Const DATASET_REF_DA As String = "setSrcRef"
    Public Const GCB_REF_DA As String = "setSrcCB"
    Public Const UNITS_DO As String = "units"
    Public Const MUL_DA As String = "multiplier"
    Public Const SIUNIT_DA As String = "SIUnit"
    Public Const EXT_BND_NAME_DO As String = "Ind"
    Public Const EXT_BND_ANIN_DO As String = "AnIn"
    ''' <summary>
    ''' Either of these bindable types can be passed to GetExtBndPvtTypes; "OrdRun" gives names such
    ''' as "OrdRun-AppID".
    ''' </summary>
    Public Const VIP_BINDABLE_TYPE As String = "VIP"
    Public Const ORDRUN_BINDABLE_TYPE As String = "OrdRun"
    Public Const ANIN_PREFIX As String = "AnIP"
    ''' <summary>
    ''' These field names become the suffixes after the hyphen in the names that GetExtBndPvtTypes
    ''' builds.
    ''' </summary>
    Public Const NAME As String = "Name"
    Public Const MAC_ADDRESS As String = "MAC"
    Public Const APP_ID As String = "AppID"
    Public Const CONF_REVISION As String = "ConfRev"
    Public Const DATA_INDEX As String = "DataIdx"
    Public Const ELEMENT_INDEX As String = "ElmntIdx"
    Public Const DATA_TYPE As String = "DataTyp"
    Public Const QUAL_IDX_ENABLED As String = "QtyIdxEnabled"
    Public Const QUAL_IDX As String = "QtyIdx"
    Public Const QUAL_ELEMENT_IDX As String = "QElmntIdx"
    Public Const EXPRESSION As String = "Exp"
    Public Const TARGET_VALUE As String = "TargetVal"
    Public Const QUAL_BIT As String = "QtyBit"
    Public Const DEFAULT_VALUE As String = "DefVal"
    Public Const CONFIGURED As String = "Configured"
    ''' <summary>
    ''' This is the all-zero address in dotted form.
    ''' </summary>
    Public Const NULL_IP_ADDRESS As String = "0.0.0.0"
    ''' <summary>
    ''' Compared against the upper-cased IED name, so it must stay in upper case; also the prefix
    ''' replaced when the previous IED name is empty.
    ''' </summary>
    Public Const DEFAULT_IED_NAME As String = "TEMPLATE"
    ''' <summary>
    ''' The prefix is the first four characters of each of the three SNTP names below, so a check
    ''' for this prefix matches all three.
    ''' </summary>
    Public Const SNTP_P_TYPE_PREFIX As String = "SNTP"
    Public Const SNTP_POLL_RATE_P_TYPE As String = "SNTP Poll Rate"
    Public Const SNTP_EXT_SERVER_01_P_TYPE As String = "SNTP External Server 1 IP Address"
    Public Const SNTP_EXT_SERVER_02_P_TYPE As String = "SNTP External Server 2 IP Address"
    ''' <summary>
    ''' VB string literals do not treat the backslash as an escape, so this separator is one
    ''' backslash character.
    ''' </summary>
    Public Const CBNAME_SEPARATOR As String = "\"
    Public Const CBORINAME As String = "oriName"
    ''' <summary>
    ''' The prefix and the namespace URI are meant to be used as a pair.
    ''' </summary>
    Public Const FENNOZA_NAMESPACE_PREFIX As String = "FennoZa"
    Public Const FENNOZA_NAMESPACE As String = "http://www.zallanex-electric.com/FennoZa/XMLSchema"
    ''' <summary>
    ''' The match, mismatch and reset arrays are parallel with 14 entries each; index i in all three
    ''' describes the same field, so they must change together.
    ''' </summary>
    Public Shared ReadOnly ExtBndMatchPatterns As String() = New String() {"[A-Fa-f0-9-]+",
                                                                           "[A-Fa-f0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-9]+",
                                                                           "[0-1]+",
                                                                           "[01]"}
    ''' <summary>
    ''' Each mismatch pattern is a single negated character class, so one match anywhere in a value
    ''' means one bad character; the match patterns use + to cover whole runs instead, except the
    ''' last, which matches exactly one 0 or 1.
    ''' </summary>
    Public Shared ReadOnly ExtBndMismatchPatterns As String() = New String() {"[^A-Fa-f0-9-]",
                                                                              "[^A-Fa-f0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-9]",
                                                                              "[^0-1]",
                                                                              "[^01]"}
    ''' <summary>
    ''' Every reset value satisfies its match pattern and contains no character of its mismatch
    ''' pattern; new values must keep that.
    ''' </summary>
    Public Shared ReadOnly ExtBndResetValues As String() = New String() {"01-0C-CD-01-00-00",
                                                                         "0",
                                                                         "0",
                                                                         "1",
                                                                         "1",
                                                                         "0",
                                                                         "0",
                                                                         "0",
                                                                         "1",
                                                                         "1",
                                                                         "0",
                                                                         "1",
                                                                         "0",
                                                                         "0"}
    ''' <summary>
    ''' Returns 15 names of the form BindableType-field, for example "VIP-MAC" for "VIP".
    ''' </summary>
    Public Shared Function GetExtBndPvtTypes(BindableType As String) As String()
        ' VB arrays take their upper bound in ReDim, so Pvts(14) has 15 slots, indexed 0 to 14.
        Dim Pvts As String()
        ReDim Pvts(14)
        Dim prefix As String

        ' Because VB's & treats Nothing as an empty string, a null BindableType gives names such
        ' as "-MAC" and not an error.
        prefix = BindableType & "-"
        Pvts(0) = prefix & MAC_ADDRESS
        Pvts(1) = prefix & APP_ID
        Pvts(2) = prefix & CONF_REVISION
        Pvts(3) = prefix & DATA_INDEX
        Pvts(4) = prefix & ELEMENT_INDEX
        ' Slot 5 is skipped here and filled further down; each slot from 0 to 14 is still assigned
        ' exactly once.
        Pvts(6) = prefix & DATA_TYPE
        Pvts(7) = prefix & QUAL_IDX_ENABLED
        Pvts(8) = prefix & QUAL_IDX
        Pvts(9) = prefix & QUAL_ELEMENT_IDX
        Pvts(10) = prefix & EXPRESSION
        Pvts(11) = prefix & TARGET_VALUE
        Pvts(12) = prefix & QUAL_BIT
        ' DefVal is written late but lands between ElmntIdx at slot 4 and DataTyp at slot 6, so
        ' callers indexing the result see it at 5.
        Pvts(5) = prefix & DEFAULT_VALUE
        Pvts(13) = prefix & CONFIGURED
        ' Name takes the last slot, 14, one past the 14 entries of the pattern and reset arrays.
        Pvts(14) = prefix & NAME
        Return Pvts
    End Function

End Class
End Namespace

' Wraps either a full MCL data set or only its version info, answers which version-dependent
' features that version allows, and trims content the version cannot carry. The full-data
' constructor clones its input, so every change made by Validate_contents lands on a private copy
' that callers read back through MCLData. The version-only constructor leaves MCLData returning
' Nothing and makes Validate_contents pass at once. Most Version_supports_* checks share one rule:
' an unknown major version or version 1.0 is refused and anything else is accepted.
' Validate_contents calls Validate_MCL_version, downgrades what fails, then empties the
' invalid-signal list, so a second call no longer reports those signals.
Option Strict On
Option Explicit On
Imports MCLLib.cMCLFilter
Imports System.Linq
Imports gMsgBox

''' <summary>
''' use the detect version function from MCL_Data
''' </summary>
''' <remarks></remarks>
Public Class cMCL_version_validator

#Region "Class properties"

''' <summary>
''' True only when built from a full cMCLData; it gates both the MCLData property and the content
''' checks in Validate_contents.
''' </summary>
Private m_Have_Full_MCL_Data As Boolean = False
Private m_MCLData As cMCLData = Nothing

#End Region

#Region "Object constructor"

Public Sub New(ByVal MCLData As cMCLData)
  ' Cloning keeps the flag resets and array truncations done in Validate_contents away from the
  ' caller's object.
  m_MCLData = DirectCast(MCLData.Clone(), cMCLData)
  m_Have_Full_MCL_Data = True
End Sub

Public Sub New(ByVal Version As cMCL_Version_info)

  m_MCLData = New cMCLData()
  m_Have_Full_MCL_Data = False
  ' Only the version is copied here, so this instance can answer the Version_supports_* questions
  ' but has no real content to validate.
  m_MCLData.Version = DirectCast(Version.Clone(), cMCL_Version_info)

End Sub

#End Region

#Region "Read only properties"

Public ReadOnly Property MCLData As cMCLData
  Get

    ' A version-only instance hands back Nothing so its placeholder data is never mistaken for
    ' real content.
    If m_Have_Full_MCL_Data = True Then
      Return m_MCLData
    End If
    Return Nothing
  End Get
End Property

#End Region

#Region "Class methods"

''' <summary>
''' validates all version dependent capabilities
''' </summary>
''' <returns></returns>
''' <remarks></remarks>
Public Function Validate_MCL_version() As Boolean

  ' Fails when the data marks datasets or RCBs as configurable but the version cannot carry them;
  ' for example version 1.0 with datasets configurable returns False.
  If Version_supports_datasets() = False AndAlso m_MCLData.Dataset.Are_configurable = True Then
    Return False
  ElseIf Version_supports_RCBs() = False AndAlso m_MCLData.ReportControlBlock.Are_configurable = True Then
    Return False
  End If

  Return True
End Function

Public Function IsRejuvenated() As Boolean

  Dim rejuvenated As Boolean = False

  ' Both parts must hold: a major version of 2 with minor 0 gives False, and any minor with a
  ' major whose integer value is 1 or less also gives False.
  If CInt(m_MCLData.Version.Major_version) > 1 Then
    If m_MCLData.Version.Minor_version > 0 Then
      rejuvenated = True
    End If
  End If

  Return rejuvenated

End Function


''' <summary>
''' Returns true if the mapped signals are packed.
''' </summary>
''' <returns></returns>
''' <remarks></remarks>
Public Function Version_supports_packing() As Boolean
  ' Only an exact V2_x major version counts; every other major value, Unknown included, returns
  ' False.
  Return CBool(IIf(m_MCLData.Version.Major_version = MCL_Version.V2_x, True, False))
End Function

''' <summary>
''' Function to provide the application with a version dependent level of capabilities.
''' </summary>
''' <returns></returns>
''' <remarks></remarks>
Public Function Version_supports_datasets() As Boolean

  ' Traced: V1_x with minor 1 gives True, V1_x with minor 0 gives False, and Unknown gives False
  ' whatever the minor is.
  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    'can not accept dataset until version 1.1
    Return False
  End If

  Return True

End Function


''' <summary>
''' functions to be called prior to appication initiated actions. This is to keep the workflow of the applicaiton simple
''' </summary>
''' <returns></returns>
''' <remarks></remarks>
Public Function Version_supports_RCBs() As Boolean

  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    Return False
  End If

  Return True

End Function

Public Function Version_supports_ExtRef_BindingType() As Boolean

  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    Return False
  End If

  Return True

End Function

Public Function Version_supports_ExtRef_MAC_Address() As Boolean

  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    Return False
  End If

  Return True

End Function

Public Function Version_supports_ExtRef_SrcPath() As Boolean

  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    Return False
  End If

  Return True

End Function
Public Function Version_supports_ExtRef_PassThrough_Expr() As Boolean

  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    Return False
  End If

  Return True

End Function

Public Function Version_supports_ExtRef_MMS_DestPath() As Boolean

  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    Return False
  End If

  Return True

End Function

Public Function Version_supports_ExtRef_Quality() As Boolean

  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    Return False
  End If

  Return True

End Function

Public Function Version_supports_Comms_APName_and_Subnetwork() As Boolean

  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    Return False
  End If

  Return True

End Function

Public Function Version_supports_8_1_GoCB_Ref() As Boolean

  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or (m_MCLData.Version.Major_version = MCL_Version.V1_x And m_MCLData.Version.Minor_version = 0) Then
    Return False
  End If

  Return True

End Function

Public Function Version_supports_combined_SNTP_Struct() As Boolean

  ' Stricter than the other checks: every 1.x minor version is refused here, not only 1.0.
  If m_MCLData.Version.Major_version = MCL_Version.Unknown Or m_MCLData.Version.Major_version = MCL_Version.V1_x Then

    Return False
  End If

  Return True

End Function

''' <summary>
''' If validation succeeds then returns true.
''' If validation fails then returns false.
''' If validation fails a list of failures will be returned by reference.
''' </summary>
''' <param name="Log">contains a list of failures detected</param>
''' <returns>True if validation succeds</returns>
''' <remarks></remarks>
Public Function Validate_contents(Optional ByRef Log As String = "") As Boolean

  Dim validation As Boolean = True

  ' With only version info there is nothing to check, so the result is success and Log is left
  ' untouched.
  If Not m_Have_Full_MCL_Data Then
    'version does not have the data to validate against
    Return True
  End If


  If Validate_MCL_version() = False Then

    Dim log_1 As String = String.Empty

    If Version_supports_datasets() = False AndAlso m_MCLData.Dataset.Are_configurable Then
      ' The dataset flag is only switched off and the dataset content stays, whereas the RCB
      ' branch below also empties its definitions array.
      m_MCLData.Dataset.Are_configurable = False
      log_1 = vbTab & vbTab & My.Resources.Resources.STATUS_DATASETS & vbNewLine
    End If

    If Version_supports_RCBs() = False AndAlso m_MCLData.ReportControlBlock.Are_configurable = True Then
      m_MCLData.ReportControlBlock.Are_configurable = False
      ReDim Preserve m_MCLData.ReportControlBlock.Definitions(-1)
      log_1 += vbTab & vbTab & My.Resources.Resources.STATUS_RCB_CONFIG & vbNewLine
    End If

    validation = False
    ' This assignment replaces any text the caller passed in Log; later steps only append to it.
    Log = My.Resources.Resources.ERROR_HEADING & vbTab & My.Resources.Resources.ERROR_MCL_VERSION_INCOMPATIBLE & ": "

    If Not (String.IsNullOrEmpty(log_1)) Then
      Log += vbNewLine & log_1
    End If

  End If

  If m_MCLData.ExternalBinding.Invalid_signals.Length > 0 Then

    ' Adds a line break when a version error is already logged; otherwise it starts the log with
    ' the heading.
    If Not (String.IsNullOrEmpty(Log)) Then
      Log += vbNewLine
    Else
      Log = My.Resources.Resources.ERROR_HEADING
    End If

    For Each signal As cSignal In m_MCLData.ExternalBinding.Invalid_signals
      ' In each line, %x in the resource text becomes the signal's SrcPath and %n becomes its
      ' SCL_LN_Location.
      Log += vbTab & My.Resources.Resources.ERROR_BAD_EXTREF.Replace("%x", signal.SrcPath).Replace("%n", signal.SCL_LN_Location) & vbNewLine
    Next

    validation = False
    ' Emptying the list after it is logged means the same signals are not reported again and the
    ' held copy carries no invalid signals.
    ReDim Preserve m_MCLData.ExternalBinding.Invalid_signals(-1)

  End If

  Return validation

End Function


#End Region

End Class

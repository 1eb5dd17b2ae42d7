' Builds a CID file from an ICD file. Save(IEDName, path) first checks the schema version, the
' path, the IED name and the file ID taken from the path. It then reads the ICD as SCL, rejects
' editions below Edition 2 and generates MCL data from the first IED summary. Next it renames the
' IED, re-prefixes report and publishing identifiers that began with the old name, sets the SCL ID
' to the file ID, optionally filters the data and encodes it into SCL at the target path. The ICD
' path and schema version are fields set by the constructor or properties and read during Save.
Imports CIDLib.SCL_DATA_MODEL
Imports System.Text.RegularExpressions
Imports MCLLib
Namespace Global.CIDLib
Public Class cCIDCreator
    Private m_SchemaVersion As String
    Private m_ICDFile As String

    Public Property ICDFile As String
        Get
            Return m_ICDFile
        End Get
        Set(value As String)
            m_ICDFile = value
        End Set
    End Property

    Public Property SchemaVersion As String
        Get
            Return m_SchemaVersion
        End Get
        Set(value As String)
            m_SchemaVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Final write step: wraps the MCL data together with the ICD path and the output path, and
    ''' encodes it with the current SchemaVersion.
    ''' </summary>
    Private Sub Save(CIDFilePath As String, MCLDataOutput As cMCLData)
        Dim sclMclWrapper As SCL_DATA_MODEL.cSCLMCLWrapper

        sclMclWrapper = New SCL_DATA_MODEL.cSCLMCLWrapper(MCLDataOutput, m_ICDFile, CIDFilePath)
        sclMclWrapper.EncodeMCLIntoSCL(SchemaVersion)
    End Sub

    ''' <summary>
    ''' The Ed2 filter writes into a fresh object, and the caller's reference is replaced with a
    ''' clone of that result, which is why the parameter is ByRef.
    ''' </summary>
    Private Sub FilterMCLData(ByRef mclData As cMCLData)
        Dim filtered As cMCLData
        Dim filter As cMCLFilter

        filtered = New cMCLData
        filter = New cMCLFilter
        filter.FilterMCLDataEd2(mclData, filtered)
        mclData = filtered.Clone
    End Sub

    ''' <summary>
    ''' Only "V03.1" is accepted, so an instance built with any other version fails at the start of
    ''' Save.
    ''' </summary>
    Private Function IsSchemaValid() As Boolean
        Return m_SchemaVersion.Equals("V03.1")
    End Function

    ''' <summary>
    ''' Checks run in order and the first failure throws: empty, longer than the Ed2 maximum, any
    ''' character outside letters, digits and underscore, a leading digit, or an upper-cased name
    ''' equal to DEFAULT_IED_NAME. For example, "1IED" passes the character check but fails the
    ''' start check.
    ''' </summary>
    Private Sub Validate_IED_Name(IEDName As String)
        If String.IsNullOrEmpty(IEDName) Then
            Throw New Exception(My.Resources.ERROR_IED_NAME_EMPTY)
        ElseIf IEDName.Length > cConstants.IED_NAME_MAX_LENGTH_ED2 Then
            Throw New Exception(My.Resources.ERROR_IED_NAME_TOO_LONG.Replace("#", cConstants.IED_NAME_MAX_LENGTH_ED2.ToString))
        ElseIf Regex.IsMatch(IEDName, "[^a-zA-Z0-9_]") Then 'Check for any none alphanumerical characters in string
            Throw New Exception(My.Resources.ERROR_IED_NAME_INVALID_CHAR)
        ElseIf Regex.IsMatch(IEDName, "^[0-9\s]") Then 'Check for any invalid starting characters (number, whitespace)
            Throw New Exception(My.Resources.ERROR_IED_NAME_INVALID_START_CHAR)
        ElseIf String.Equals(IEDName.ToUpper, cConstants.DEFAULT_IED_NAME) Then 'Check if IED Name equals "TEMPLATE"
            Throw New Exception(My.Resources.ERROR_IED_NAME_IS_TEMPLATE)
        End If
    End Sub

    Private Sub Validate_File_ID(FileID As String)
        If String.IsNullOrEmpty(FileID) Then
            Throw New Exception(My.Resources.ERROR_SCL_ID_EMPTY)
        ElseIf FileID.Length > cConstants.FILE_ID_SIZE Then
            Throw New Exception(My.Resources.ERROR_SCL_ID_TOO_LONG.Replace("#", cConstants.FILE_ID_SIZE.ToString))
        End If
    End Sub

    ''' <summary>
    ''' The old name must be read before it is overwritten, because UpdateRCB and UpdateGCB use it
    ''' to find the prefixes to replace.
    ''' </summary>
    Private Sub UpdateIEDName(MCLData As cMCLData, IEDName As String)
        Dim PrevIED As String

        PrevIED = MCLData.IEDDetails.IEDName
        MCLData.IEDDetails.IEDName = IEDName
        UpdateRCB(MCLData, PrevIED)
        UpdateGCB(MCLData, PrevIED)
    End Sub

    ''' <summary>
    ''' An empty old name falls back to DEFAULT_IED_NAME so identifiers carrying the default prefix
    ''' are still renamed; e.g. old "ABC", new "XYZ": Report_id "ABCLD0/rcb" becomes "XYZLD0/rcb",
    ''' while ids without the prefix stay unchanged.
    ''' </summary>
    Private Sub UpdateRCB(MCLData As cMCLData, prevIED As String)
        If MCLData.ReportControlBlock.Definitions.Length > 0 Then
            If String.IsNullOrEmpty(prevIED) Then prevIED = cConstants.DEFAULT_IED_NAME

            For Each RCB As cReport_Control_Block In MCLData.ReportControlBlock.Definitions
                If RCB.Report_id.StartsWith(prevIED) Then
                    RCB.Report_id = MCLData.IEDDetails.IEDName & RCB.Report_id.Remove(0, prevIED.Length)
                End If
                If RCB.Dataset.StartsWith(prevIED) Then
                    RCB.Dataset = MCLData.IEDDetails.IEDName & RCB.Dataset.Remove(0, prevIED.Length)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same prefix renaming as UpdateRCB, applied to each publishing service's GoID and DataSet.
    ''' </summary>
    Private Sub UpdateGCB(MCLData As cMCLData, prevIED As String)
        If MCLData.Publishing.Services.Length > 0 Then
            If String.IsNullOrEmpty(prevIED) Then prevIED = cConstants.DEFAULT_IED_NAME

            For Each service As cService In MCLData.Publishing.Services
                If service.GoID.StartsWith(prevIED) Then
                    service.GoID = MCLData.IEDDetails.IEDName & service.GoID.Remove(0, prevIED.Length)
                End If
                If service.DataSet.StartsWith(prevIED) Then
                    service.DataSet = MCLData.IEDDetails.IEDName & service.DataSet.Remove(0, prevIED.Length)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The schema version defaults to "V03.1", the only value IsSchemaValid accepts.
    ''' </summary>
    Public Sub New(ICDFileName As String, Optional SchemaVersion As String = "V03.1")
        m_ICDFile = ICDFileName
        m_SchemaVersion = SchemaVersion
    End Sub

    Public Sub Save(IEDName As String, CIDFilePath As String, Optional bFilter As Boolean = True)
        Dim cid As SCLLib.cSCL
        Dim scdHeader As SCLLib.cIEDIdentification()
        Dim mcl As cMCL
        Dim MCLData As cMCLData
        Dim FileID As String

        If Not IsSchemaValid() Then
            Throw New Exception(My.Resources.ERROR_SAVE_SCHEMA_INVALID.Replace("#", m_SchemaVersion))
        ElseIf String.IsNullOrEmpty(CIDFilePath) Then
            Throw New Exception(My.Resources.ERROR_SAVE_CID_PATH_EMPTY)
        End If

        Validate_IED_Name(IEDName)
        ' File ID is the output file name without its extension, e.g. "C:\out\Bay1.cid" gives
        ' "Bay1".
        FileID = IO.Path.GetFileNameWithoutExtension(CIDFilePath)
        Validate_File_ID(FileID)
        cid = New SCLLib.cSCL(m_ICDFile)
        If cid.Get_IEC_Edition < SCLLib.IEC_Edition.Edition_2 Then
            Throw New Exception(My.Resources.ERROR_SAVE_ICD_INVALID_EDITION)
        Else
            scdHeader = cid.GenerateIEDSummary()
            If scdHeader.Length = 0 Then Throw New Exception(My.Resources.ERROR_SAVE_ICD_INVALID)
            mcl = New cMCL(m_ICDFile)
            ' Only the first IED summary from the ICD is used.
            MCLData = mcl.GenerateMCLFromSCLEd2(scdHeader(0))
            UpdateIEDName(MCLData, IEDName)
            If Not FileID.Equals(MCLData.IEDDetails.SCLID) Then MCLData.IEDDetails.SCLID = FileID
            If bFilter Then FilterMCLData(MCLData)
            Save(CIDFilePath, MCLData)
        End If

    End Sub
End Class
End Namespace

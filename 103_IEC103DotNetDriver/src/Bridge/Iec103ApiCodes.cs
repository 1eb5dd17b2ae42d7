namespace IEC103DotNetDriver.Bridge
{
    // Return codes and states of the managed IEC 103 file API (AIec103DotNetFileDll); success is 0.

    public enum Iec103ReturnType_t
    {
        Iec103RETURNTYPE_SUCCESS = 0,
        Iec103RETURNTYPE_LIB_NOT_INITIALIZED = -1,
        Iec103RETURNTYPE_FILEID_UNKNOWN = -2,
        Iec103RETURNTYPE_GROUPID_UNKNOWN = -3,
        Iec103RETURNTYPE_SETTINGIDX_OUTOFBOUND = -4,
        Iec103RETURNTYPE_INCONSISTENT_DATAMODEL = -5
    }

    public enum Iec103FileReturn_t
    {
        Iec103FILERETURN_SUCCESS = 0,
        Iec103FILERETURN_LIB_NOT_INITIALIZED = -1,
        Iec103FILERETURN_UNKNOWN_FILEID = -2,
        Iec103FILERETURN_UNKNOWN_META_VERSION = -3,
        Iec103FILERETURN_DEPEND_MP_USED = -4,
        Iec103FILERETURN_UNKNOWN_FAILURE = -5
    }

    /// <summary>
    /// Edit state of a point (setMPState); an unchanged point has the state 0.
    /// </summary>
    public enum Iec103EditedState_t
    {
        Iec103EDITEDSTATE_CHANGED = 1
    }

    /// <summary>
    /// Task codes handed to the document through theApp.m_tempInfo.
    /// </summary>
    internal static class ApplicationConst
    {
        public const int TEMP_INFO_TASK_NEW_FILE = (int)DP362.TEMPINFO_NEWSETTINGSDOC;
    }
}

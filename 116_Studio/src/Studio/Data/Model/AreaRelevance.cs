namespace Studio.Data.Model
{
    /// <summary>
    /// The last part of an IEC 103 folder's node-helper key: for the IEC 61850 folder the protocol
    /// (IEC 103 = 3), for the S30 folders their folder type (FileFolderEnum).
    /// </summary>
    public enum AreaRelevance
    {
        RELEVANCE_IEC103_IEC61850 = 3,
        RELEVANCE_IEC103_S30_INNER_DISTURBANCE_RECORD_FOLDER = 17,
        RELEVANCE_IEC103_S30_DAILY_LOGS_FOLDER = 18,
        RELEVANCE_IEC103_S30_DATAEXCHANGE_FOLDER = 19
    }
}

namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
    /// <summary>
    /// This class represents a settings file (or folder) for which we 
    /// need special treatment.
    /// </summary>
    public class SpecialFile
    {
        public string FileName { get; private set; }
        public SpecialFileTreatment Treatment { get; private set; }
        /// <summary>
        /// The parameter spelling "threatment" is only the constructor argument; the property is
        /// Treatment.
        /// </summary>
        public SpecialFile(string fileName, SpecialFileTreatment threatment) 
        {
			FileName= fileName;
			Treatment= threatment;
        }
    }

    #region Enums
    /// <summary>
    /// These are the work actions which this application can handle
    /// </summary>
    public enum WorkAction
    {
        /// <summary>
        /// None is the default value. Program.GetAction has no case for it, so leaving it unset
        /// aborts the run.
        /// </summary>
        None = 0,
        /// <summary>
        /// Print helpful information about the application and/or actions the 
        /// user can take
        /// </summary>
        ShowHelp,
        /// <summary>
        /// Create a backup
        /// </summary>
        Backup,
        /// <summary>
        /// Restore a backup to program folder
        /// </summary>
        Restore,
        /// <summary>
        /// Delete a backup and all related files
        /// </summary>
        Delete
    }

    /// <summary>
    /// Work modes indicate how files will be copied to/from the backup folder
    /// </summary>
    public enum WorkMode
    {
        /// <summary>
        /// None is the zero default; the other modes choose how files are copied to and from the
        /// backup folder.
        /// </summary>
        None = 0,
        Normal,
        PreV500,
        PreV400,
        PreRebr,
        Debranded
    }

    /// <summary>
    /// When saving preferences some files require special attention.
    /// They are handled as instructed by this enum.
    /// </summary>
    public enum SpecialFileTreatment
    {
        /// <summary>
        /// DoNotCopy is 0, so a default SpecialFileTreatment means the file is skipped.
        /// </summary>
        DoNotCopy =0,
        UserConfig = 1,
        DefaultConnection = 2,
        PredefinedConnection = 3,
        ScanNetworkConnection = 4,
        ExternalEditor = 5
    }
    #endregion Enums
}

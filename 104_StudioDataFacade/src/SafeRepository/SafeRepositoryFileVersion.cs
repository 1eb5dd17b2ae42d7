namespace Studio.Data.Facade.SafeRepository
{
    /// <summary>
    /// Defines the last version number of the safe repository.
    /// </summary>
    public enum SafeRepositoryFileVersion
    {
        /// <summary>
        /// Used as the major version number.
        /// </summary>
        Major   = 0,

        /// <summary>
        /// Used as the minor version number.
        /// </summary>
        Minor   = 1,
    }
}

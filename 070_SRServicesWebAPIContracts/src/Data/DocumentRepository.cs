namespace SR.Services.WebAPI.Contracts.Data
{
    /// <summary>
    /// Defines in which repository the documents are stored.
    /// </summary>
    public enum DocumentRepository
    {
        /// <summary>
        /// Specific repository.
        /// </summary>
        Specific,

        /// <summary>
        /// Generic repository.
        /// </summary>
        Generic
    }
}

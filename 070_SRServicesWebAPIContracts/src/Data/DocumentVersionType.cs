namespace SR.Services.WebAPI.Contracts.Data
{
    /// <summary>
    /// Major is 0 and Minor is 1. The examples show which part of the version label changes.
    /// </summary>
    public enum DocumentVersionType
    {
        /// <summary>
        ///     Changes describing a Major impact on the document.
        ///     Ex: Version 1.0 to Version 2.0
        /// </summary>
        Major,

        /// <summary>
        ///     Changes describing a Minor impact on the document.
        ///     Ex: Version 1.0 to Version 1.1
        /// </summary>
        Minor
    }
}

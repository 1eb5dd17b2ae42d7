namespace SR.Services.WebAPI.Contracts.Data
{
    /// <summary>
    ///     Defines the access of the document in SR.
    /// </summary>
    public enum DocumentTarget
    {
        /// <summary>
        ///     Document visible from everyone.
        /// </summary>
        Public,

        /// <summary>
        ///     Document visible only by the user owning the Document.
        /// </summary>
        Private,

        /// <summary>
        ///     Document only visible from the hosting Community.
        /// </summary>
        Restricted,

        /// <summary>
        ///     Document kept in the repository of a product (reference and serial number).
        /// </summary>
        Product
    }
}

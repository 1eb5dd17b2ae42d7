namespace Studio.Data.Model
{
    /// <summary>
    /// For the elements with IsDefault flag.
    /// </summary>
    public interface IIsDefault
    {
        /// <summary>
        /// Default flag to be set.
        /// </summary>
        bool IsDefault { get; set; }
    }
}

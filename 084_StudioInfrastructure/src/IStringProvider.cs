namespace Studio.Infrastructure
{
    #region IStringProvider

    /// <summary>
    /// Implemented by String Providers
    /// </summary>
    public interface IStringProvider
    {
        /// <summary>
        /// Takes no arguments, so each implementation decides on its own which text to return.
        /// </summary>
        string GetString();
    }

    #endregion // IStringProvider
}

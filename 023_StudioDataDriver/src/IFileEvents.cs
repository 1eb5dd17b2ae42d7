namespace Studio.Data.Driver
{
    using System;
    using System.Collections;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// A class that describes the interface needed by all specific driver classes that want to support procesing of
    /// the Events IFileEvents interface
    /// </summary>
    public interface IFileEvents
    {
        #region Properties

        /// <summary>
        /// Property for the collection of all Events Object.
        /// </summary>
        IList EventsCollection { get; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Method to start event reading
        /// </summary>
        /// <returns>Operation result</returns>
        [SuppressMessage("Microsoft.Naming", "CA1724:TypeNamesShouldNotMatchNamespaces", MessageId="Studio.Data.Driver.File")]
        int Read();

        #endregion Methods
    }
}

using System.Linq;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;

namespace Studio.Data.Library
{
    /// <summary>
    /// Base class of any connection management provider, responsible for creating a ConnectionProxy from a IConnection business object.
    /// </summary>
    public abstract class AbstractConnectionProxyFactory : IElementProxyFactory
    {
        #region Public functions

        /// <summary>
        /// Creates a IConnectionProxy by using the given business object.
        /// </summary>
        /// <param name="element">Represents the business object on which this class will apply.</param>
        /// <returns>Returns an IElementProxy instance.</returns>
        public abstract IElementProxy Create(IElement element);

        #endregion Public functions

        #region Abstract properties

        /// <summary>
        /// Gets the supported element type.
        /// </summary>
        public abstract string SupportedType { get; }
        #endregion Abstract properties
    }
}

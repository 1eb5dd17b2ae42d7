using System.Linq;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library
{
    /// <summary>
    /// Concrete implementation of IElementProxyFactory responsible for creating a DataConnectionFolderProxy from a DataConnectionFolder business object.
    /// </summary>
    public class ConnectionFolderProxyFactory : IElementProxyFactory
    {
        #region Public functions

        /// <summary>
        /// Creates a IElementProxy by using the given business object.
        /// </summary>
        /// <param name="element">Represents the business object on which this class will apply.</param>
        /// <returns>Returns an IElementProxy instance.</returns>
        public IElementProxy Create(Model.IElement element)
        {
            DataConnectionFolder dataConnectionFolder = element as DataConnectionFolder;
            if (dataConnectionFolder == null)
            {
                return null;
            }
            return new ConnectionFolderProxy(dataConnectionFolder);
        }

        /// <summary>
        /// Gets the supported element type.
        /// </summary>
        public string SupportedType
        {
            get { return typeof(DataConnectionFolder).ToString(); }
        }

        #endregion Public functions
    }
}

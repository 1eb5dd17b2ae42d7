using System.Linq;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library
{
    /// <summary>
    /// Concrete implementation of IElementProxyFactory responsible for creating a BayProxy from a BayFolder / Bay business object.
    /// </summary>
    public class BayProxyFactory : IElementProxyFactory
    {
        #region Public functions

        /// <summary>
        /// Creates a BayProxy by using the given business object.
        /// </summary>
        /// <param name="element">Represents the business object on which this class will apply.</param>
        /// <returns>Returns an IElementProxy instance.</returns>
        public IElementProxy Create(Model.IElement element)
        {
            // A null element or any type other than DataBay yields a null proxy instead of an
            // exception, so callers must check the result.
            DataBay dataBay = element as DataBay;
            if (dataBay == null)
            {
                return null;
            }
            return new BayProxy(dataBay);
        }
                                        
        /// <summary>
        /// Gets the supported element type.
        /// </summary>
        public string SupportedType
        {
            // The full type name is the key used to match this factory to DataBay elements;
            // renaming or moving DataBay changes the key.
            get { return typeof(DataBay).ToString(); }
        }

        #endregion Public functions
    }
}

using System.Text;
using Melrovex.Globalization;

namespace Studio.Data.Library
{
    /// <summary>
    /// Concrete implementation of GenericElementProxy<DataBay>;defines application specific configuration functionalities on a BaY object.
    /// </summary>
    public class BayProxy : GenericElementProxy<Data.Model.Configuration.DataBay>
    {
        /// <summary>
        /// Initializes a new instance of the BayProxy class.
        /// </summary>
        /// <param name="element">Business object on which this class will apply.</param>
        internal BayProxy(Data.Model.Configuration.DataBay element)
            : base(element) { }

        #region Public properties

        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            // The label comes from the language resources, so it follows the current UI language
            // rather than being a fixed string.
            get { return LanguageResources.GetString("Bay"); }
        }        
        #endregion Public properties
    }
}

/*
 * Wraps a DataSubStation with the default GenericElementProxy behavior, changing only the
 * displayed type name to the localized "Substation". Its internal constructor leaves creation to
 * this assembly, as SubStationProxyFactory does.
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;

namespace Studio.Data.Library
{
    public class SubStationProxy : GenericElementProxy<DataSubStation>
    {
        #region Constructors

        internal SubStationProxy(DataSubStation element)
            : base(element)
        {
        }

        #endregion

        #region Properties

        public override string TypeName
        {
            get
            {
                return LanguageResources.GetString("Substation");
            }
        }

        #endregion
    }
}

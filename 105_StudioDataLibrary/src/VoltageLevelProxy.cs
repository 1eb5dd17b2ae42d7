/*
 * Wraps a DataVoltageLevel with the default GenericElementProxy behavior and reports the localized
 * "VoltageLevel" as its type name. Its internal constructor leaves creation to this assembly, for
 * instance VoltageLevelProxyFactory.
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;

namespace Studio.Data.Library
{
    public class VoltageLevelProxy : GenericElementProxy<DataVoltageLevel>
    {
        #region Constructors

        internal VoltageLevelProxy(DataVoltageLevel element)
            : base(element)
        {
        }

        #endregion

        #region Properties

        public override string TypeName
        {
            get
            {
                return LanguageResources.GetString("VoltageLevel");
            }
        }

        #endregion
    }
}

/*
 * Creates a VoltageLevelProxy for a DataVoltageLevel and returns null for any other element or for
 * null. The SupportedType key is the full DataVoltageLevel type name, the same pattern the
 * substation and storage factories use.
 */
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library
{
    public class VoltageLevelProxyFactory : IElementProxyFactory
    {
        #region Methods

        public IElementProxy Create(IElement element)
        {
            var thisVoltageLevel = element as DataVoltageLevel;
            if (thisVoltageLevel == null)
            {
                return null;
            }
            else
            {
                return new VoltageLevelProxy(thisVoltageLevel);
            }
        }

        #endregion

        #region Properties

        public string SupportedType
        {
            get
            {
                return typeof(DataVoltageLevel).ToString();
            }
        }

        #endregion
    }
}

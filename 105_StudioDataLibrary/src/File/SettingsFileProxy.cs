/*
 * Concrete settings file proxy that passes its DataFile element to AbstractSettingsFileProxy and
 * adds no behaviour of its own.
 */
using Studio.Data.Model;
using System.Xml.Serialization;
using Studio.Settings;
using Melrovex.Globalization;

namespace Studio.Data.Library.File
{
    public class SettingsFileProxy : AbstractSettingsFileProxy
    {
        #region Constructor
        /// <summary>
        /// constructor.
        /// </summary>
        /// <param name="element"></param>
        public SettingsFileProxy(Studio.Data.Model.Configuration.DataFile element)
            : base(element)
        {
        }
        #endregion
    }
}

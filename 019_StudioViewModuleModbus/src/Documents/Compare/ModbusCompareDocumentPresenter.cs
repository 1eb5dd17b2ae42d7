/*
 * Supplies the per-setting values that the compare document shows for Modbus settings.
 */
using System.Collections.Generic;
using Studio.Data.Driver;
using Studio.Data.Driver.File.Modbus;
using Studio.View.Module.Document;

namespace Studio.View.Module.Modbus.Documents.Compare
{
    public class ModbusCompareDocumentPresenter : DocumentComparePresenter
    {
        public ModbusCompareDocumentPresenter(IDocumentCompareView view)
            : base(view)
        {

        }

        /// <summary>
        /// Returns null for a null setting and an empty list for a setting that is not a Modbus
        /// setting.
        /// </summary>
        protected override List<string> CreateValuesList(ISetting setting)
        {
            if (setting == null)
            {
                return null;
            }

            List<string> l = new List<string>();

            if (setting is AModbusSetting)
            {
                l.Add(FormatValue(setting.ValuePresentation, setting.Unit));
                // Error-index settings with index strings list the formatted value first, followed
                // by every index string.
                if (setting.Type == ISetting.tagDataType.MBErr_Index && setting.IndexStrings != null
                    && setting.IndexStrings.Count > 0)
                {
                    l.AddRange(setting.IndexStrings);
                }

            }

            return l;
        }
    }
}

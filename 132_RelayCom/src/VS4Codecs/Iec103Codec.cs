using System.Collections.Generic;
using System.Linq;
using DataModel.G5;
using DataModel.IEC103;

namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// Decodes the IEC 60870-5-103 data configuration view: the selectable lists (a parameter
    /// per list, one data item per value) and the configured rows (the "ProtConf" parameter,
    /// one row per value).
    /// </summary>
    public class Iec103Codec
    {
        public List<Iec103OptionList> ParseSelectableItems(List<Parameter> items)
        {
            var lists = new List<Iec103OptionList>();
            foreach (var parameter in items.Where(p => !p.IsLiteral && p.ItemName != Iec103Constants.PROT_CONF_NAME))
            {
                var list = new Iec103OptionList();
                int listIndex = lists.Count;
                foreach (var value in parameter.GetUserValueArray().Where(v => !string.IsNullOrEmpty(v)))
                {
                    var item = Iec103DataRowItemsFactory.ParseIec103DataItem(value, listIndex, parameter);
                    if (item != null)
                    {
                        list.Add(item);
                    }
                }

                lists.Add(list);
            }

            return lists;
        }

        public List<Iec103DataConfRowItem> ParseRowItems(List<Parameter> items, List<Iec103OptionList> optionLists, bool isDigital)
        {
            var rows = new List<Iec103DataConfRowItem>();
            var configuration = items.FirstOrDefault(p => p.ItemName == Iec103Constants.PROT_CONF_NAME);
            if (configuration == null)
            {
                return rows;
            }

            for (int i = 0; i < configuration.Length; i++)
            {
                var row = Iec103ConfItemFactory.ParseRawDataIntoItem(configuration.GetUserValue(i) ?? string.Empty, configuration.GetDeviceValue(i) ?? string.Empty, optionLists, isDigital);
                if (row != null)
                {
                    rows.Add(row);
                }
            }

            return rows;
        }

        /// <summary>
        /// The rows whose data items exist in the target's lists; the others become empty.
        /// </summary>
        public string[] GetValidUserValues(string[] values, List<Iec103OptionList> optionLists)
        {
            return values.Select(v =>
            {
                var row = Iec103ConfItemFactory.ParseRawDataIntoItem(v ?? string.Empty, optionLists, v != null && v.Contains(" E="))
                          ?? Iec103ConfItemFactory.ParseRawDataIntoItem(v ?? string.Empty, optionLists, false);
                return row != null && row.ToDeviceString() != null ? v : string.Empty;
            }).ToArray();
        }
    }
}

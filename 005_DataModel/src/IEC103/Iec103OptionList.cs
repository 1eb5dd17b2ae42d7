using DataModel.Utils;

using System;
using System.Collections.Generic;
using System.Linq;

namespace DataModel.IEC103
{
    /// <summary>
    /// This represents one selectable list item
    /// </summary>
    public class Iec103OptionList : List<Iec103DataItem>
    {
        public Iec103Constants.DataPointType DataPointType { get; set; }


        /// <summary>
        /// Finds a selectable item from list using given list index and measurand
        /// </summary>
        /// <param name="listIndex">Index of the selectable list</param>
        /// <param name="measurand">Index of the selectable item from that list</param>
        /// <returns>The item found or null if not found</returns>
        public static Iec103DataItem FindDataItem(List<Iec103OptionList> selectableItemLists, int listIndex, int measurand)
        {
            // A negative measurand means nothing is selected and gives null. A measurand missing
            // from the list gives the "-" placeholder. listIndex must be a valid list position, or
            // the indexer throws.
            if (measurand >= 0)
            {
                return selectableItemLists[listIndex].Find(dataItem => dataItem.IntIndex == measurand) ?? Iec103DataItem.BuildNoneSelectedItem(listIndex, measurand);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Measurands come as text like "4,5,6". Non-numeric and negative parts are dropped. A
        /// negative listIndex gives null, not an empty list.
        /// </summary>
        public static List<Iec103DataItem> FindDataItems(List<Iec103OptionList> selectableItemLists, int listIndex, string measurands)
        {
            if (listIndex >= 0)
            {
                return measurands.Split(',')
                    .Select(item =>
                    {
                        if (int.TryParse(item, out int parsedMeasurand))
                        {
                            return FindDataItem(selectableItemLists, listIndex, parsedMeasurand);
                        }

                        return null;
                    })
                    .Where(item => item != null).ToList();
            }
            else
            {
                return null;
            }
        }
    }
}

/*
 * Orders setting elements by GenericId in descending order, so a higher id sorts first and equal
 * ids compare as 0.
 */
using System.Collections.Generic;
using Studio.Data.Driver;

namespace Studio.View.Module.Document
{
    class SettingElementComparer : IComparer<ISettingElement>
    {
        public int Compare(ISettingElement x, ISettingElement y)
        {
            if(x.GenericId == y.GenericId)
            {
                return 0;
            }
            else if(x.GenericId > y.GenericId)
            {
                return -1;
            }
            else
            {
                return 1;
            }
        }
    }
}

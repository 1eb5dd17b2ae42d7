using System;
using System.Collections.ObjectModel;
using System.Reflection;

namespace Studio.Data.Driver.File.Iec103
{
	/// <summary>
	/// Iec103 groups lined.
	/// </summary>
	[DefaultMember("Item")]
    public class AIec103GroupsLined : KeyedCollection<Int32, ASettingsGroup>
    {
		/// <summary>
		/// Gets keys for item.
		/// </summary>
		/// <returns>item group id</returns>
		/// <param name="item">actual item</param>
        protected override Int32 GetKeyForItem(ASettingsGroup item)
        {
            return item.GroupId;
        }
    }
}

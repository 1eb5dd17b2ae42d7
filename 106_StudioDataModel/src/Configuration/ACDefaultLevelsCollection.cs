/*
 * Keyed collection of default levels indexed by each level's Name; adding two levels with one name
 * throws.
 */
using System.Collections.ObjectModel;

namespace Studio.Data.Model.Configuration
{
	public class ACDefaultLevelsCollection : KeyedCollection<string, ACDefaultLevel>
	{
		#region KeyedCollection<string,ACDefaultLevel> Members

		protected override string GetKeyForItem(ACDefaultLevel item)
		{
			return item.Name;
		}

		#endregion
	}
}

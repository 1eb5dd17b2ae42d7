/*
 * A tree node that exposes its parameters and subgroups as collection views, which bound code can
 * filter or sort. Its display name prefers Desc and falls back to Name when Desc is blank.
 */
using System.ComponentModel;

namespace Lorvenia.Data.DeviceModels
{
	public class TreeGroup
	{
		public virtual string Name { get; set; }
		public virtual string Desc { get; set; }
		public virtual string DisplayName => string.IsNullOrWhiteSpace(Desc) ? Name : Desc;
	    public virtual ICollectionView Parameters { get; set; }
		public virtual ICollectionView Groups { get; set; }
	}
}

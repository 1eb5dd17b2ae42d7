using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Lorvenia.Data.DeviceModels
{
	/// <summary>
	/// Group that can nest further groups as well as parameters.
	/// </summary>
	public class GenericGroup : TemplateGroup<GenericParameter>
	{
		public ObservableCollection<GenericGroup> Groups { get; set; }

		/// <summary>
		/// Gets the full list of children (Tab and Parameters).
		/// </summary>
		/// <value>
		/// The full list of children.
		/// </value>
		public ObservableCollection<object> AllChildren
		{
			get
			{
				List<object> allChildren = new List<object>();
				allChildren.AddRange(Groups);
				allChildren.AddRange(Parameters);
				return new ObservableCollection<object>(allChildren);
			}
		}
	}
}

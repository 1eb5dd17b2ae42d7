/*
 * A top-level tree tab whose selection and expansion flags notify bound views on every set, and
 * whose children are exposed as one collection view.
 */
using System.ComponentModel;
using Lorvenia.MVVM.Base;

namespace Lorvenia.Data.DeviceModels
{
	public class TreeTab : ObservableObject
	{
		private bool _isSelected;
		private bool _isExpanded;

		public bool IsSelected
		{
			get { return _isSelected; }
			set
			{
				_isSelected = value;
				OnPropertyChanged("IsSelected");
			}
		}
		public bool IsExpanded
		{
			get { return _isExpanded; }
			set
			{
				_isExpanded = value;
				OnPropertyChanged("IsExpanded");
			}
		}

		public string Name { get; set; }
		public ICollectionView AllChildren { get; set; }
	}
}

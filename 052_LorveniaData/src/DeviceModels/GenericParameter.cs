/*
 * A parameter node for a tree view. IsSelected and IsExpanded raise change notifications through
 * ObservableObject so a bound view updates, while the other properties are plain and do not
 * notify. Name, Value, DisplayName and FullDisplayName are virtual so subclasses such as
 * P5Parameter can derive them.
 */
using Lorvenia.MVVM.Base;

namespace Lorvenia.Data.DeviceModels
{
	public class GenericParameter : ObservableObject
	{
		private bool _isSelected;
		private bool _isExpanded;

        public object Bag { get; set; }
        public string Id { get; set; }
        public string IdSettingFileType { get; set; }
        public string IdSettingFullName { get; set; }
        public string IdSettingName { get; set; }
        public string IdSettingProperty { get; set; }
        public virtual string Name { get; set; }
        public virtual string Value { get; set; }
        public virtual string DisplayName { get; set; }
        public virtual string FullDisplayName { get; set; }
        public string SettingFileType { get; set; }
        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                _isSelected = value;
                // The notification fires on every set, even when the value does not change.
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
        /// <summary>
        /// Starts true, so a new parameter counts as enabled until it is set otherwise.
        /// </summary>
        public bool Enabled { get; set; } = true;
	}
}

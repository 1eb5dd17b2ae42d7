/*
 * A named group holding an observable collection of parameters of type T.
 */
using System.Collections.ObjectModel;

namespace Lorvenia.Data.DeviceModels
{
	public class TemplateGroup<T>
	{
		public virtual string Name { get; set; }
		public virtual ObservableCollection<T> Parameters { get; set; }
	}
}

using System.Collections.Generic;

namespace Studio.Data.Facade.DevicesList.Data
{
	/// <summary>
	/// A component holding other components; serializing it serializes its children in the order
	/// they were added.
	/// </summary>
	public abstract class ExComposite : ExComponent
	{
		private List<ExComponent> children = new List<ExComponent>();

		public void AddChild(ExComponent child)
		{
			this.children.Add(child);
		}

		public override void Serialize()
		{
			foreach (ExComponent child in this.children)
			{
				child.Serialize();
			}
		}
	}
}

namespace Studio.Data.Facade.DevicesList.Data
{
	/// <summary>
	/// A base leaf Class for the Serializable leaf.
	/// </summary>
	public abstract class ExLeaf : ExComponent
	{
		/// <summary>
		/// Override this in the child classes to write the specifc
		/// Serialization code.
		/// </summary>
		public override void Serialize()
		{
			// intentionally left blank
		}
	}
}

namespace Studio.Data.Facade.Connection
{
	/// <summary>
	/// Defines the types of a connection parameter.
	/// </summary>
	public enum ParameterTypeEnum
	{
		/// <summary>
		/// Selection parameters are edited through a value index, IntNumber parameters through min
		/// and max limits, and Other through neither.
		/// </summary>
		Selection = 0,
		IntNumber = 1,
		Other = 2,
	}
}

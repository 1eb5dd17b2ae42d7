using TORVATRA.Driver;
using TORVATRA.Driver.Interface;

namespace TORVATRA.TreeMap
{
	/// <summary>
	/// Contais the edited nod names
	/// </summary>
	internal static class XmlNodeNames
	{
		/// <summary>
		/// Contain the new label for the name attribute.
		/// </summary>
		public const string NEW = "new";
		/// <summary>
		/// Contain the add label for the name attribute.
		/// </summary>
		public const string ADD = "add";
		/// <summary>
		/// Name label
		/// </summary>
		public const string NAME = "name";
		/// <summary>
		/// Remove label
		/// </summary>
		public const string REMOVE = "remove";
		/// <summary>
		/// The Modbus label
		/// </summary>
		public const string MODBUS = "Modbus";
		/// <summary>
		/// The Corier label
		/// </summary>
		public const string COURIER = "Courier";
		/// <summary>
		/// The IEC label
		/// </summary>
		public const string IEC = "IEC870-5-103";
    }
}

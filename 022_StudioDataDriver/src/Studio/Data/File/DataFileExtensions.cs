namespace Studio.Data.File
{
	public class DataModelFolders
	{
		public static string COURIER = "Courier";

		public static string SR103 = "S&R-103";

		public static string MODBUS = "S&R-Modbus";

		public static string DEFAULTS = "Defaults";
	}
}
namespace Studio.Data.File
{
	public class DataFileFolders
	{
		public static string CONFIGURATION = "Configuration";

		public static string COURIER = "Courier";

		public static string MODBUS = "Modbus";

		public static string IEC103 = "IEC103";

		public static string IEC61850 = "IEC61850";

		public static string SETTINGS = "Settings";

		public static string PSL = "PSL";

		public static string BTC = "BTC";

		public static string MENU = "Menu";

		public static string EVENTS = "Events";

		public static string DR = "DR";

		public static string DNP = "DNP";
	}
}
namespace Studio.Data.File
{
	public class DataFileExtensions
	{
		public static string SR = ".set";

		public static string SR103 = ".x3v";

		public static string PSL = ".psl";

		public static string MENU = ".lng";

		public static string EVT = ".evt";

		public static string EVE = ".eve";

		public static string DRC = ".cfg";

		public static string DRD = ".dat";

		public static string DRH = ".hdr";

		public static string MCL = ".mcl";

		public static string BTC = ".btc";

		public static string SFD = ".sfd";

		public static string TXT = ".txt";

		public static string DNP = ".dnp";
	}
}

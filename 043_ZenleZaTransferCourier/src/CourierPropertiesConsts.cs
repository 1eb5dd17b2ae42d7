namespace ZenleZa.TransferCourier
{
	/// <summary>
	/// Properties are updated when user is downloading settings. Transfer application processes properties
	/// usually based on string keys.
	/// 
	/// Let's have them in one place instead of littering the code with strings.
	/// </summary>
	class CourierPropertiesConsts
	{
		/// <summary>
		/// Keys for device properties written during a settings download; the values are the key
		/// strings themselves.
		/// </summary>
		public const string ModelType = "ModelType";        // ex. P123
		public const string ModelName = "ModelName";        // ex 0701XX (Courier) or P123 (Smart Transfer)
		public const string Description = "Description";    // ex K3
		public const string PlantReference = "PlantReference";
		public const string SerialNumber = "SerialNumber";
		public const string SoftwareReference = "SoftwareReference";
		/// <summary>
		/// The key string differs from the constant name.
		/// </summary>
		public const string Banner = "DeviceBanner";
		public const string CalvitecPx40Edition = "CalvitecPx40Edition";
	}
}

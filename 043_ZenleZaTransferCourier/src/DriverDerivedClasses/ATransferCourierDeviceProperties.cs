using Studio.Data.Driver.Command.Courier;
using Studio.Data.Library.Device.Connection;

namespace ZenleZa.TransferCourier.DriverDerivedClasses
{
	/// <summary>
	/// ACourierDeviceProperties is mostly a copy of the Studio object.
	/// </summary>
	class ATransferCourierDeviceProperties : ACourierDeviceProperties
	{
		#region CONSTRUCTION & DESTRUCTION

		public ATransferCourierDeviceProperties(IConnectionProxy connProxy)
			:base(connProxy)
		{ }

		#endregion

		#region PROPERTIES

		/// <summary>
		/// Reports itself as already initialised, so the Studio base class initialisation is
		/// skipped.
		/// </summary>
		protected override bool IsIntInit()
		{
			// !Warning! This should not be initialized.
			return true;
		}

		#endregion
	}
}

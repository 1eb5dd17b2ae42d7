using Studio.Data.Driver.Command.Courier;
using Studio.Data.Library.Device.Connection;

namespace ZenleZa.TransferCourier.DriverDerivedClasses
{
	/// <summary>
	/// Strictly based on Studio ACourierCommandControl.
	/// </summary>
	public class ATransferCourierCommandControl : ACourierCommandControl
	{
		#region CONSTRUCTION & DESTRUCTION

		public ATransferCourierCommandControl( IConnectionProxy connProxy )
			: base( connProxy )
		{ }

		#endregion

		#region PROPERTIES

		/// <summary>
		/// Reports itself as already initialised, so the base class initialisation is skipped.
		/// </summary>
		protected override bool IsIntInit()
		{
			// !Warning! This should not be initialized.
			return true;
		}

		#endregion

		#region METHODS

		/// <summary>
		/// Reads the groups of the device for the transfer manager (the base keeps it protected).
		/// </summary>
		public new bool LoadGroups()
		{
			return base.LoadGroups();
		}

		#endregion
	}
}

/*
 * Relay type collection that reports itself as already initialized and overrides the factory, so
 * CreateRelayType returns ATransferCourierRelayType instances.
 */
using Studio.Data.Driver.File;
using Studio.Data.Driver.Courier;

namespace ZenleZa.TransferCourier.DriverDerivedClasses
{
	class ATransferCourierRelayTypeCollection : ACourierRelayTypeCollection
	{
		#region PROPERTIES

		protected override bool IsIntInit()
		{
			// !!! This should not be initialized.
			return true;
		}

		#endregion

		#region METHODS
		protected override ACourierRelayType CreateRelayType()
		{
			return new ATransferCourierRelayType();
		}

		#endregion
	}
}

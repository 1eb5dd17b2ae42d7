using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;

namespace ZenleZa.TransferCourier.DriverDerivedClasses
{
	/// <summary>
	/// Derived type whose models collection creates transfer-specific relay models.
	/// </summary>
	class ATransferCourierRelayType : ACourierRelayType
	{
		#region CONSTRUCTION & DESTRUCTION

		// The original constructor is not public.
		public ATransferCourierRelayType()
		{
			// RelayModel does not cast parent in same manner ..
			m_pModelsCollection = new ATransferCourierRelayModelCollection(this);
		}
		#endregion
	}
}

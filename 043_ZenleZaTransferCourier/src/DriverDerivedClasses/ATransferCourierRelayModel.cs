/*
 * Relay model whose constructor replaces the inherited languages collection with the
 * transfer-specific one, passing itself as that collection's parent.
 */
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;

namespace ZenleZa.TransferCourier.DriverDerivedClasses
{
	class ATransferCourierRelayModel : ACourierRelayModel
	{
		#region CONSTRUCTION & DESTRUCTION

		public ATransferCourierRelayModel(ARelayType parent)
			: base(parent)
		{
			m_pLanguagesCollection = new ATransferCourierLangDescCollection(this);
		}

		#endregion
	}
}

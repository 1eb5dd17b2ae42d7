using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;

namespace ZenleZa.TransferCourier.DriverDerivedClasses
{
	/// <summary>
	/// Defined to have namespace ready for Courier implementation.
	/// </summary>
	class ATransferCourierRelayModelCollection : ACourierRelayModelCollection
	{
		#region CONSTRUCTION & DESTRUCTION

		/// <summary>
		/// The original constructor is not public.
		/// </summary>
		public ATransferCourierRelayModelCollection(ACourierRelayType parent)
			: base(parent)
		{
		}
		#endregion

		#region PROPERTIES

		/// <summary>
		/// Always reports initialised, so the base class never fills the collection itself.
		/// </summary>
		protected override bool IsIntInit()
		{
			// !Warning! This should not be initialized.
			return true;
		}

		/// <summary>
		/// Override so the base collection builds the derived relay model type.
		/// </summary>
		protected override ACourierRelayModel CreateRelayModel()
		{
			// base.Parent is the relay type that owns this collection.
			return new ATransferCourierRelayModel(base.Parent);
		}
		#endregion
	}
}

using Studio.Data.Driver.Courier;

namespace ZenleZa.TransferCourier.DriverDerivedClasses
{	
	/// <summary>
	/// Defined to have namespace ready for Courier implementation.
	/// </summary>
	class ATransferCourierLangDescCollection : ACourierLangDescCollection
	{
		#region CONSTRUCTION & DESTRUCTION

		/// <summary>
		/// The original constructor is not public.
		/// </summary>
		public ATransferCourierLangDescCollection(ACourierRelayModel parent)
			: base(parent)
		{
		}
		#endregion

		#region PROPERTIES

		/// <summary>
		/// Always reports initialised so the base class loads no language descriptions itself.
		/// </summary>
		protected override bool IsIntInit()
		{
			// !Warning! This should not be initialized.
			return true;
		}

		#endregion
	}
}

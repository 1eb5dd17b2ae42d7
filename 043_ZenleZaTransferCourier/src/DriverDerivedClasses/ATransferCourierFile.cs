using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;

namespace ZenleZa.TransferCourier.DriverDerivedClasses
{
	class ATransferCourierFile : ACourierFile
	{
		#region PROPERTIES

		/// <summary>
		/// Always reports initialised, so the base initialisation never runs.
		/// </summary>
		protected override bool IsIntInit()
		{
			// !Warning! This should not be initialized.
			return true;
		}

		#endregion

	}
}

using ZenleZa.Transfer.Common.Interface;
using Unity;

namespace ZenleZa.TransferCourier
{
	public static class IUnityContainerExtension
	{
		/// <summary>
		/// Registered under SUPPORTED_DEV_FAMILY as its name, so a resolve must pass that name to
		/// get this manager.
		/// </summary>
		public static IUnityContainer AddCourierTransferManagerConnector(this IUnityContainer services)
		{
			// Register as TransferManager.
			// Named registry allows keeping both Modbus and Courier versions available.
			services.RegisterType<ITransferManager, CourierTransferManager>(CourierTransferManager.SUPPORTED_DEV_FAMILY);

			// Returning the container lets registrations be chained.
			return services;
		}
	}
}

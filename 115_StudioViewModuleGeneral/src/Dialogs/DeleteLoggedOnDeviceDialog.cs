using Studio.Data.Facade;
using Studio.Data.Library.Device;
using Studio.Security;
using Studio.View.Module.Security.Dialogs;

namespace Studio.View.Module.General.Dialogs
{
	/// <summary>
	/// Shown before a logged-on device (or its connection) is deleted: the close-connection dialog
	/// listing only this device, whose log-off runs through the security module's presenter.
	/// </summary>
	public class DeleteLoggedOnDeviceDialog : CloseConnectionDialog
	{
		public DeleteLoggedOnDeviceDialog(IDeviceConnectionManager deviceConnectionManager, IDataFacade dataFacade, IDeviceProxy device)
		{
			ShowCloseStudioButton = false;
			new CloseConnectionDialogPresenter(this, deviceConnectionManager, dataFacade);
			LoadData(new[] { device });
		}
	}
}

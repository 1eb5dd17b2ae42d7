using Studio.Data.Driver.File;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.Device;

namespace Studio.View.Module.Device.Workers
{
	/// <summary>
	/// Sends one settings file to a device folder over the device's default connection; all the
	/// sending is AbstractSendWorker's, a protocol module derives from this worker to act before
	/// and after the upload.
	/// </summary>
	public class SendSettingsWorker : AbstractSendWorker
	{
		public SendSettingsWorker(IDataFacade dataFacade, IDeviceProxy deviceProxy, IFileFolderProxy folderProxy, AFileTyped fileToSend)
			: base(dataFacade, deviceProxy, folderProxy, fileToSend)
		{
		}

		public SendSettingsWorker(IDataFacade dataFacade, IDeviceProxy deviceProxy, IFileFolderProxy folderProxy, IFileProxy fileToSend)
			: base(dataFacade, deviceProxy, folderProxy, fileToSend)
		{
		}
	}
}

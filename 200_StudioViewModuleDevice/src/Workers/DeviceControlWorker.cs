using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library.Device.Command;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Device.Workers
{
	/// <summary>
	/// Connects to a device over its default port's default connection and loads what its driver's
	/// command control reads from it (groups, commands, properties, breakers, ports), for the
	/// device supervision dialog.
	/// </summary>
	public class DeviceControlWorker : AbstractConnectionRelatedWorker
	{
		public AbstractCommandControl CommandControl { get; private set; }

		public DeviceControlWorker(IDataFacade facade, DataDevice device)
			: base(facade)
		{
			OnlineElement = device.DefaultPort;
		}

		protected override void OnDoWork(DoWorkEventArgs e)
		{
			base.OnDoWork(e);
			Succeeded = false;

			bool connectionSuccess = TestConnection();
			if (!connectionSuccess)
			{
				LogTestConnection(ConnectionProxy, connectionSuccess);
				return;
			}

			ChangeMessage(LanguageResources.GetString("ExtractingDataFromDevice") + "...");
			IDriverManager manager = DataFacade.Drivers.GetManager(((IProtocolType)ConnectionProxy).ProtocolType);
			AbstractCommandControl commandControl = manager == null ? null : manager.GetCommandControl(ConnectionProxy);
			if (commandControl == null || !commandControl.Load())
			{
				ChangeMessage(LanguageResources.GetString(commandControl != null && commandControl.Canceled ? "OperationAborted" : "OperationFail"));
				return;
			}
			CommandControl = commandControl;
			Succeeded = true;
			ReportProgress(100);
		}
	}
}

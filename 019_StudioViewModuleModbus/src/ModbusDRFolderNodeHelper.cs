using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.General.NodeHelper;
using System.Globalization;
using System.Windows.Forms;
using Studio.Security;

namespace Studio.View.Module.Modbus
{
	/// <summary>
	/// Disturbance-record folder node for Modbus devices. It adds the Modbus extract command to the
	/// toolbar and the context menu.
	/// </summary>
	public class ModbusDRFolderNodeHelper : DisturbancesFolderNodeHelper
	{
		/// <summary>
		/// Destructeur
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing)
				{
					// The invokers must be taken off the shared command before base disposal, or
					// the command keeps references to disposed items.
					CommandManager.GetCommand(@"DeviceModbusExtractDisturbances").InvokerRemove(mExtractDisturbancesTSB);
					CommandManager.GetCommand(@"DeviceModbusExtractDisturbances").InvokerRemove(mExtractDisturbancesTSMI);
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// Acc√®de au type g√©n√©rique de noeud compatibles avec ce noeud
		/// </summary>
		public override string CompatibleType
		{
			get
			{
				// Adds the protocol type 2 to the base type, so this helper only matches Modbus
				// folders. For example "X" becomes "X,2".
				return string.Format(CultureInfo.InvariantCulture, @"{0},{1}"
					, base.CompatibleType
					, 2);
			}
		}

		/// <summary>
		/// Construction de la barre d'outils
		/// </summary>
		protected override void BuildToolBar()
		{
			base.BuildToolBar();
			// The invoker is added after the base toolbar is built, so the button already exists
			// when it is registered.
			CommandManager.GetCommand(@"DeviceModbusExtractDisturbances").InvokerAdd(mExtractDisturbancesTSB);
		}

		/// <summary>
		/// Construction du menu contextuel
		/// </summary>
		protected override void BulidContextMenu()
		{
			base.BulidContextMenu();
			CommandManager.GetCommand(@"DeviceModbusExtractDisturbances").InvokerAdd(mExtractDisturbancesTSMI);
		}

		/// <summary>
		/// Update items according to the selection
		/// </summary>
		/// <param name="proxy"></param>
		protected override void OnSelectionChanged(IElementProxy proxy)
		{
			// Call the base method
			base.OnSelectionChanged(proxy);
			// Perform specific actions
			if (proxy != null && IsCompatible(proxy.Data))
			{
				// V√©rification du droit d'acc√®s
				bool			right = Tools.IsElementAccessible(proxy.Data);
				// R√©cup√©ration de l'option bridge (de la connexion)
				bool			bridge = IsBridgeInitialized(proxy);
				// V√©rification de l'√©tat du data de l'√©l√©ment s√©lectionn√©,
				// On ne doit pas l'afficher pour du sauvegard√© seul sans appareil
				DataDevice		device = (DataDevice)proxy.Data.GetFirstParentByType<DataDevice>();
				// A folder with no parent device is treated as not a template.
				bool			onlyStored = false;
				if (device != null)
					onlyStored = device.IsTemplate;
				// On valorise les items
				// L'outil est toujours accessible pour le Modbus...(On n'a pas besoin de convertion)
				mExtractDisturbancesTSB.Available = right && bridge && !onlyStored;
				mExtractDisturbancesTSMI.Available = right && bridge && !onlyStored;
			}
		}
	}
}

using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.Security;
using Studio.View.Module.General.NodeHelper;
using System;
using System.Globalization;
using System.Windows.Forms;

namespace Studio.View.Module.Modbus
{
	/// <summary>
	/// Events folder node for Modbus devices. It wires the Modbus event-extraction command.
	/// </summary>
	public class ModbusEventsFolderNodeHelper : EventsFolderNodeHelper
	{
		/// <summary>
		/// Type g√©n√©rique de noeud compatibles avec ce noeud
		/// </summary>
		public override string CompatibleType
		{
			get
			{
				// The ",2" suffix limits this helper to Modbus (protocol type 2) folders.
				return string.Format(CultureInfo.InvariantCulture, @"{0},{1}"
					, base.CompatibleType
					, 2);
			}
		}
		/// <summary>
		/// Destructeur
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing)
				{
					CommandManager.GetCommand(@"DeviceModbusExtractEvents").InvokerRemove(mExtractEventsTSB);
					CommandManager.GetCommand(@"DeviceModbusExtractEvents").InvokerRemove(mExtractEventsTSMI);
					// On detruit les boutons (avant l'appel de la classe sinon,
					// ils serront pris √† zero par la classe de base EventsFolderNodeHelper)
					mExtractEventsTSB.Dispose();
					mExtractEventsTSMI.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// Construction de la barre d'outils
		/// </summary>
		protected override void BuildToolBar()
		{
			base.BuildToolBar();
			CommandManager.GetCommand(@"DeviceModbusExtractEvents").InvokerAdd(mExtractEventsTSB);
		}

		/// <summary>
		/// Construction du menu contextuel
		/// </summary>
		protected override void BulidContextMenu()
		{
			base.BulidContextMenu();
			CommandManager.GetCommand(@"DeviceModbusExtractEvents").InvokerAdd(mExtractEventsTSMI);
		}
	}
}

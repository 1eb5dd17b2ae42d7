/*
 * Extends the settings-folder node helper only by appending ",2" to the base compatible type, the
 * same suffix the other Modbus node helpers use.
 */
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Security;
using Studio.View.Module.General.NodeHelper;
using System;
using System.Globalization;
using System.Windows.Forms;

namespace Studio.View.Module.Modbus
{
	public class ModbusSettingsFolderNodeHelper : SettingsFolderNodeHelper
	{
		/// <summary>
		/// Type g√©n√©rique de noeud compatibles avec ce noeud
		/// </summary>
		public override string CompatibleType
		{
			get
			{
				// Invariant culture keeps the suffix text the same on every locale.
				return string.Format(CultureInfo.InvariantCulture, @"{0},{1}"
					, base.CompatibleType
					, 2);
			}
		}
	}
}

using Studio.Security;
using Studio.View.Module.General.NodeHelper;
using System;
using System.Globalization;

namespace Studio.View.Module.Modbus
{
	/// <summary>
	/// Readout folder node limited to Modbus folders by the ",2" compatible type.
	/// </summary>
	public class ModbusReadoutFolderNodeHelper : ReadoutFolderNodeHelper
	{
		/// <summary>
		/// Type g√©n√©rique de noeud compatibles avec ce noeud
		/// </summary>
		public override string CompatibleType
		{
			get
			{
				return string.Format(CultureInfo.InvariantCulture, @"{0},{1}"
					, base.CompatibleType
					, 2);
			}
		}
	}
}

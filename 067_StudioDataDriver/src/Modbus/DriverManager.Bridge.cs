using System;
using System.Diagnostics;
using System.Globalization;

using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// Start of the Modbus bridge and the language it is started in.
	/// </summary>
	public partial class DriverManager
	{
		/// <summary>
		/// Initializes the bridge dll with the main window handle; the bridge state tells the
		/// files, proxies and commands whether they may call it.
		/// </summary>
		private unsafe bool InitModbusBridge(ValueType windowHandle)
		{
			void* pWindow = (windowHandle is IntPtr) ? ((IntPtr)windowHandle).ToPointer() : null;
			// The program hands the drivers its language only after it has initialized them, so
			// the bridge starts in the language of the user interface's culture.
			if (string.IsNullOrEmpty(AModbusDll.Language))
			{
				UILanguage = CultureInfo.CurrentUICulture.Name;
			}
			int result = AModbusDll.SetDataModelsPath(pWindow);
			if ((int)AModbusDll.Error.OK != result)
			{
				Debug.WriteLine("DriverManager::InitModbusBridge(): AModbusDll::SetDataModelsPath() failed [" + result + "].");
			}
			m_bModbusBridgeState = (int)AModbusDll.Error.OK == result;
			return m_bModbusBridgeState;
		}

		/// <summary>
		/// Language of the bridge, named by the first word of the culture's English name; it is
		/// applied when the bridge is initialized.
		/// </summary>
		public virtual string UILanguage
		{
			set
			{
				CultureInfo ci = null;
				try
				{
					ci = CultureInfo.GetCultureInfo(value);
				}
				catch (ArgumentException e)
				{
					Debug.WriteLine(e.Message);
				}
				AModbusDll.Language = GetLanguageFromCiEnglishName(ci);
			}
		}

		/// <summary>
		/// Modbus data model names carry no scan pattern, so this is the data model full name.
		/// </summary>
		public virtual string GetDataModelFullNameWithoutScan(DataDevice device)
		{
			return GetDataModelFullName(device);
		}
	}
}

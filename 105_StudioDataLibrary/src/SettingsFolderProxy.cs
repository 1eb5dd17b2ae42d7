/*
 * Shows a folder under the localized "Settings" name; only operation code 3 is accepted, and only
 * while IsSupported is true.
 */
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class SettingsFolderProxy : AbstractFileFolderProxy
	{
		public override string Name
		{
			get
			{
				return LanguageResources.GetString("Settings");
			}
		}
		public SettingsFolderProxy(DataFileFolder element) : base(element)
		{
		}
		public override bool IsOperationSupported(int operation)
		{
			return this.IsSupported && operation == 3;
		}
	}
}

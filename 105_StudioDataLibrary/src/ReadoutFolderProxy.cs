/*
 * Shows a folder under the localized "Measurements" name and refuses every operation, whatever
 * IsSupported holds.
 */
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class ReadoutFolderProxy : AbstractFileFolderProxy
	{
		public override string Name
		{
			get
			{
				return LanguageResources.GetString("Measurements");
			}
		}
		public ReadoutFolderProxy(DataFileFolder element) : base(element)
		{
		}
		public override bool IsOperationSupported(int operation)
		{
			return false;
		}
	}
}

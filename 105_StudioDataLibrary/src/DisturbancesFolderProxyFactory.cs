/*
 * Wraps any DataFileFolder in a DisturbancesFolderProxy, without checking the folder's own type,
 * and returns null for other elements. SupportedType is the DataFileFolder type name followed by
 * ",2", formatted with the invariant culture.
 */
using System.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class DisturbancesFolderProxyFactory : AbstractFileFolderProxyFactory
	{
		public override IElementProxy Create(IElement element)
		{
			DataFileFolder dataFileFolder = element as DataFileFolder;
			IElementProxy result;
			if (dataFileFolder == null)
			{
				result = null;
			}
			else
			{
				result = new DisturbancesFolderProxy(dataFileFolder);
			}
			return result;
		}
		public override string SupportedType
		{
			get
			{
				return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.SupportedType, 2);
			}
		}
	}
}

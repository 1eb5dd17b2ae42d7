/*
 * Picks the proxy class for a DataFile. External files get ExternalFileProxy, and
 * SettingsFile-type files whose parent is named "Settings" in any letter case get
 * SettingsFileProxy. Every other file gets FileProxy, and non-files give null.
 */
using System;
using Studio.Data.Library.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class FileProxyFactory : IElementProxyFactory
	{
		public virtual IElementProxy Create(IElement element)
		{
			IElementProxy result;
			DataFile dataFile;
			if ((dataFile = (element as DataFile)) == null)
			{
				result = null;
			}
			else
			{
				if (dataFile.IsExternalFile)
				{
					result = new ExternalFileProxy(dataFile);
				}
				else if (dataFile.Parent.Name.Equals("Settings", StringComparison.InvariantCultureIgnoreCase))
				{
					if (dataFile.DataFileType == DataFileType.SettingsFile)
					{
						result = new SettingsFileProxy(dataFile);
					}
					else
					{
						result = new FileProxy(dataFile);
					}
				}
				else
				{
					result = new FileProxy(dataFile);
				}
			}
			return result;
		}
		public virtual string SupportedType
		{
			get
			{
				return typeof(DataFile).ToString();
			}
		}
	}
}

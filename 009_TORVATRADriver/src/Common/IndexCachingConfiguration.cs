/*
 * Holds which remote server and which remote index cache path to use, persisted as XML in
 * caching.config under the default service directory. Both properties fall back to defaults when
 * unset: the server data to the facade's default server and the path to the driver setting.
 * Loading and saving go through the XML helpers of SerializableObject, and saving works on a
 * clone.
 */
using System;
using TORVATRA.Driver.DataFacade;
using TORVATRA.Driver.ServiceClasses;
using System.IO;
using System.Xml.Serialization;

namespace TORVATRA.Driver.Common
{
    [Serializable]
    public class IndexCachingConfiguration : SerializableObject
    {
        public static readonly string DefaultSavePath = Path.Combine(Commons.DefaultServiceDirectoryPath, CACHING_INDEX_CONFIG);

        private const string CACHING_INDEX_CONFIG = "caching.config";
        private SourceData mRemoteServerData;
        private string mRemoteIndexCachePath = string.Empty;

        public SourceData RemoteServerData
        {
            get
            {
                if (mRemoteServerData == null)
                {
                    // The default is not stored back, so an unset value keeps following the
                    // facade's current default.
                    return DataFacade.DataFacade.Instance.GetDefaultServerData();
                }
                return mRemoteServerData;
            }
            set { mRemoteServerData = value; }
        }

        [XmlElement("RemoteIndexCachePath")]
        public string RemoteIndexCachePath
        {
            get 
            { 
                if (!string.IsNullOrEmpty(mRemoteIndexCachePath))
                {
                    return mRemoteIndexCachePath;
                }
                return DriverSettings.DefaultRemoteIndexCachePath;
            }
            set
            {
                mRemoteIndexCachePath = value;
           }
        }

	    /// <summary>
	    /// Returns null when the file is missing.
	    /// </summary>
	    public static IndexCachingConfiguration LoadWithDecrypt(string fileName)
	    {
			return Load<IndexCachingConfiguration>(fileName);
	    }

		public void SaveWithEncrypt(string fileName)
		{
			// RemoteServerData and RemoteIndexCachePath are copied, so both are written by this
			// save.
			var tempConfig = Clone();

			Save(fileName, tempConfig);
		}

		public IndexCachingConfiguration Clone()
		{
			var clonedConfig = new IndexCachingConfiguration();
																			
			if (RemoteServerData != null)
			{
				// The getter is used here, so an unset server is replaced by a clone of the
				// default and saved explicitly. A clone that isn't a SourceData becomes null.
				clonedConfig.RemoteServerData = RemoteServerData.Clone() as SourceData;
			}

			clonedConfig.mRemoteIndexCachePath = mRemoteIndexCachePath;

			return clonedConfig;
		}

        /// <summary>
        /// Required by XmlSerializer and by the new() constraint of Load.
        /// </summary>
        public IndexCachingConfiguration()
        {}
    }
}

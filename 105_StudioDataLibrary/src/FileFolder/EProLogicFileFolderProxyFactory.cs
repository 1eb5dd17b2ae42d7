using Studio.Data.Model;
using Studio.Data.Library.File;
using Studio.Data.Model.Configuration;
using System.Globalization;

namespace Studio.Data.Library.FileFolder
{
    /// <summary>
    /// Builds a logic folder proxy for DataFileFolder elements of the Logic folder type.
    /// </summary>
    public class EProLogicFileFolderProxyFactory : AbstractFileFolderProxyFactory
    {
        #region Method
        /// <summary>
        /// Create an instance of file folder proxy
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        public override IElementProxy Create(IElement element)
        {
            // On vérifie que l'élément est du bon type.
            DataFileFolder configuration = element as DataFileFolder;
            // Returns null for any element that is not a DataFileFolder, so the caller can try
            // another factory.
            return (configuration != null) ? new EProLogicFileFolderProxy(configuration) : null;
        }
        #endregion

        #region Properties
        public override string SupportedType
        {
            // Key is the base type plus the numeric folder type, formatted invariantly so the key
            // does not vary with culture.
            get { return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.SupportedType, (int)FileFolderEnum.Logic); }
        }
        #endregion

    }
}

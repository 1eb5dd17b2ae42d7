/*
 * Creates an EProMimicFileFolderProxy for a DataFileFolder element and returns null for any other
 * element. Its key appends the Mimic enum value to the base factory key.
 */
using Studio.Data.Model;
using Studio.Data.Library.File;
using Studio.Data.Model.Configuration;
using System.Globalization;
using Studio.Logger;

namespace Studio.Data.Library.FileFolder
{
    public class EProMimicFileFolderProxyFactory : AbstractFileFolderProxyFactory
    {
        #region Method
        public override IElementProxy Create(IElement element)
        {
            // On vérifie que l'élément est du bon type.
            DataFileFolder configuration = element as DataFileFolder;
            // A null element also fails the as cast, so null is returned.
            return (configuration != null) ? new EProMimicFileFolderProxy(configuration) : null;
        }
        #endregion

        #region Properties
        public override string SupportedType
        {
            get
            { 
                // Invariant culture keeps the key text independent of the current culture.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.SupportedType, (int)FileFolderEnum.Mimic);
            }
        }
        #endregion

    }
}

/*
 * Builds an Iec61850FileProxy only for a DataFile whose direct parent is a DataFileFolder of the
 * IEC 61850 folder type. It returns null for every other element, including null.
 */
using Studio.Data.Library.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;

namespace Studio.Data.Library
{
    // ReSharper disable once InconsistentNaming
    public class Iec61850FileProxyFactory : IElementProxyFactory
    {
        #region Methods
        public virtual IElementProxy Create(IElement element)
        {
            var thisFile = element as DataFile;

            if (thisFile != null)
            {
                var thisFolder = thisFile.Parent as DataFileFolder;
                // Only the immediate parent is checked, so a file nested deeper under such a
                // folder gets no proxy here.
                if (thisFolder != null && thisFolder.FolderTypeId == (int)DataFileType.Iec61850)
                {
                    return new Iec61850FileProxy(thisFile);
                }
            }

            return null;
        }

        public virtual string SupportedType
        {
            get
            {
                // The key is the full DataFile type name, a comma, then the integer value of
                // DataFileType.Iec61850.
                return typeof(DataFile) + "," + (int)DataFileType.Iec61850;
            }
        }
        #endregion
    }
}

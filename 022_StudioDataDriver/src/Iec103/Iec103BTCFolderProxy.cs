using Melrovex.Globalization;
using System.Text;
using Studio.Data.Model.Configuration;
using Studio.Data.Library;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Folder proxy for BTC records; no operations are offered on this folder.
    /// </summary>
    public class Iec103BTCFolderProxy : AbstractFileFolderProxy
    {
        #region Constructors

        public Iec103BTCFolderProxy(DataFileFolder element)
            : base(element)
        {
        }
        #endregion

        #region Properties

        public override string Name
        {
            get
            {
                // The display name comes from the localized resources rather than from the folder
                // data.
                return LanguageResources.GetString("BTC");
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns true when the operation is supported on the folder proxy, else returns false.
        /// </summary>
        /// <param name="operation">the operation whose support is caluclated. Refer to Driver.Constants.OperationType for operation enum values.</param>
        /// <returns>True when operation is supported on the folderproxy, else returns false.</returns>
        public override bool IsOperationSupported(int operation)
        {
            // Every operation is refused, whatever the operation code.
            return false;
        }

        #endregion
    }
}

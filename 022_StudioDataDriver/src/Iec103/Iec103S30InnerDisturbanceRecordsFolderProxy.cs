using Melrovex.Globalization;
using System.Text;
using Studio.Data.Model.Configuration;
using Studio.Data.Library;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Inner disturbance-records folder proxy; no operations are offered on this folder.
    /// </summary>
    public class Iec103S30InnerDisturbanceRecordsFolderProxy : AbstractFileFolderProxy
    {
        #region Constructors

        public Iec103S30InnerDisturbanceRecordsFolderProxy(DataFileFolder element)
            : base(element)
        {
        }
        #endregion

        #region Properties

        public override string Name
        {
            get
            {
                // Uses the same resource key as the outer disturbance-records folder.
                return LanguageResources.GetString("DisturbanceRecords");
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns true when the operation is suppored on the folder proxy, else returns false.
        /// </summary>
        /// <param name="operation">the operation whose support is caluclated. Refer to Driver.Constants.OperationType for operation enum values.</param>
        /// <returns>True when operation is suppored on the folderproxy, else returns false.</returns>
        public override bool IsOperationSupported(int operation)
        {
            // Every operation is refused, whatever the operation code.
            return false;
        }

        #endregion
    }
}

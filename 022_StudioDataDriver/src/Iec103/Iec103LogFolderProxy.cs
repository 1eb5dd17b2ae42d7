using Melrovex.Globalization;
using System.Text;
using Studio.Data.Model.Configuration;
using Studio.Data.Library;
using System.ComponentModel;
using Studio.Data.Driver.File.Iec103;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Folder proxy for log records; it offers operation 3 and records whether ground-fault logs
    /// can be downloaded.
    /// </summary>
    public class Iec103LogFolderProxy : AbstractFileFolderProxy
    {
        private bool mIsGroundEventSupported;

        #region Constructors

        public Iec103LogFolderProxy(DataFileFolder element)
            : base(element)
        {
            // Stays false until Validate finds a supporting device.
            mIsGroundEventSupported = false;
        }
        #endregion

        #region Properties

        public override string Name
        {
            get
            {
                return LanguageResources.GetString("LogRecords");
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
            // Only operation code 3 is allowed, and only when the folder itself is supported.
            if (IsSupported && operation == 3)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// It checks if the acquisition of the ground fault events is supported.
        /// </summary>
        [Browsable(false)]
        public virtual bool IsGroundEventSupported { get { return mIsGroundEventSupported; } }

        /// <summary>
        /// Checks the availability of the log uploads
        /// </summary>
        public override void Validate()
        {
            // An unsupported folder or missing data leaves the ground-event flag unchanged.
            if (IsSupported == false || Data == null)
            {
                return;
            }

            // The support check needs the owning relay's type, model and language.
            DataDevice device = Data.GetFirstParentByType<DataDevice>();

            if (device == null)
            {
                return;
            }

            // Check device itself
            using (AIec103LogFileGroundFault groundFault = new AIec103LogFileGroundFault())
            {
                // A null external datamodel path is avoided here by passing an empty string.
                mIsGroundEventSupported = groundFault.IsSupported(device, string.Empty);
            }
        }
        #endregion
    }
}

using Melrovex;
using Melrovex.Globalization;
using Melrovex.V12010163;
using Studio.Data.Library;
using Studio.Settings.Properties;

namespace Studio.View.Module.Systems.Managers.Utils
{
    /// <summary>
    /// Import data models service.
    /// </summary>
    public class DmmsImport : DmmsOperation
    {
        /// <summary>
        /// The device list is passed as null, so import sends no device selection and works only
        /// from the file.
        /// </summary>
        public DmmsImport(string sdmaFilePathIn)
            : base(null, sdmaFilePathIn)
        {
        }

        /// <summary>
        /// Based on TORVATRAService start import data models operation.
        /// </summary>
        /// <returns>
        /// Operation success status.
        /// </returns>
        public override OperationResult Run()
        {
            if (this.CanContinue())
            {
                string localLanguage = LanguageResources.Language;
                // A remote path is rewritten to its UNC form because the service resolves the file
                // itself and may not see this user's mapped drives.
                string filePath = Pathing.CheckIfRemotePath(this.FilePath) ? Pathing.GetUNCPath(this.FilePath) : this.FilePath;
                string operationId = TORVATRAServiceProxy.Instance.ImportStudioDataModels(localLanguage, filePath);
                // ServiceRequest blocks and polls until the service reports that the operation has
                // ended.
                this.ServiceRequest(operationId); // Do importing operation itself.

                return this.GetOperationResult(operationId);
            }

            // This is reached when Init has not run or the operation has already been cancelled or
            // aborted.
            return OperationResult.Failed;
        }
    }
}

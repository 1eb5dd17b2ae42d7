using Melrovex;
using Melrovex.Globalization;
using Melrovex.V12010163;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Settings.Properties;

namespace Studio.View.Module.Systems.Managers.Utils
{
    /// <summary>
    /// Export data models service.
    /// </summary>
    public class DmmsExport : DmmsOperation
    {
        /// <summary>
        /// Devices are filtered in the base constructor, so GetDevicesInfo sends only the eligible
        /// ones.
        /// </summary>
        public DmmsExport(DataDevice[] allDataDevices, string filePathIn)
            : base(allDataDevices, filePathIn)
        {
        }

        /// <summary>
        /// Based on TORVATRAService start export data models operation.
        /// </summary>
        /// <returns>
        /// Operation success status.
        /// </returns>
        public override OperationResult Run()
        {
            if (this.CanContinue())
            {
                string localLanguage = LanguageResources.Language;
                // The mapped path is converted to UNC for the same reason as on import, since the
                // service process writes the file.
                string filePath = Pathing.CheckIfRemotePath(this.FilePath) ? Pathing.GetUNCPath(this.FilePath) : this.FilePath;
                string operationId = TORVATRAServiceProxy.Instance.ExportStudioDataModels(localLanguage, this.GetDevicesInfo(), filePath);
                this.ServiceRequest(operationId); // Do exporting operation itself.

                return this.GetOperationResult(operationId);
            }

            // This is returned when the status is not initialized or in progress.
            return OperationResult.Failed;
        }
    }
}

using Melrovex;
using Melrovex.Globalization;
using Melrovex.V12010163;
using Studio.Data.Library;
using Studio.Settings.Properties;

namespace Studio.View.Module.Systems.Managers.Utils
{
    /// <summary>
    /// Update data models service.
    /// </summary>
    public class DmmsUpdate : DmmsOperation
    {
        /// <summary>
        /// The file path is null, so the base CheckAccess path logic cannot apply, which is why
        /// both access methods are overridden here.
        /// </summary>
        public DmmsUpdate(Data.Model.Configuration.DataDevice[] allDataDevices)
            : base(allDataDevices, null)
        {
        }

        /// <summary>
        /// Based on TORVATRAService start update data models operation.
        /// </summary>
        /// <returns>
        /// Operation success status.
        /// </returns>
        public override OperationResult Run()
        {
            if (this.CanContinue())
            {
                string localLanguage = LanguageResources.Language;
                string operationId = TORVATRAServiceProxy.Instance.UpdateStudioDataModels(localLanguage, this.GetDevicesInfo()); 
                this.ServiceRequest(operationId); // Do updating operation itself.

                return this.GetOperationResult(operationId);
            }

            return OperationResult.Failed;
        }

        /// <summary>
        /// Checks remote path access permission.
        /// </summary>
        /// <returns>
        /// Operation success status.
        /// </returns>
        public override OperationResult CheckAccess()
        {
            if (this.CanContinue())
            {
                string localLanguage = LanguageResources.Language;
                // The update checks access to the remote server the service picks on its own,
                // rather than a user path.
                string operationId = TORVATRAServiceProxy.Instance.CheckAccessToAutoRemoteServer(localLanguage);

                this.ServiceRequest(operationId);

                return this.GetAccessResult(operationId);
            }

            return OperationResult.Failed;
        }

        /// <summary>
        /// Sets credentials for data model/dma folder acceptance.
        /// </summary>
        /// <param name="credentials">Login and password for remote location acceptance.</param>
        /// <returns>Operation result.</returns>
        public override OperationResult SetCredentials(Credentials credentials)
        {
            if (this.CanContinue())
            {
                string localLanguage = LanguageResources.Language;

                // A null path hands the credentials to the service without a particular share, and
                // Credentials must not be null here.
                string operationId = TORVATRAServiceProxy.Instance.SetServiceUsernameAndPassword(
                    localLanguage,
                    credentials.Login,
                    credentials.Password,
                    null);

                this.ServiceRequest(operationId);

                return this.GetAccessResult(operationId);
            }

            return OperationResult.Failed;
        }
    }
}

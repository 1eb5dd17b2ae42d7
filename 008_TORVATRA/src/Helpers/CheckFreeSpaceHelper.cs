using System.IO;
using Melrovex.Globalization;
using TORVATRA.Driver.Common;
using TORVATRA.MVP;
using TORVATRA.Wizard;

namespace TORVATRA.Helpers
{
    /// <summary>
    /// Checks that the drive a wizard operation writes to has room for it; installs go to the data-model folder.
    /// </summary>
    internal sealed class CheckFreeSpaceHelper
    {
        private static readonly CheckFreeSpaceHelper mInstance = new CheckFreeSpaceHelper();

        private CheckFreeSpaceHelper()
        {
        }

        public static CheckFreeSpaceHelper Instance
        {
            get { return mInstance; }
        }

        public bool CheckFreeSize(long size, TORVATRAWizardPresenter.TORVATRAOperation operation, bool showMessage)
        {
            return CheckFreeSize(RegistryServices.CourierInstallationPath, size, operation, showMessage);
        }

        public bool CheckFreeSize(string path, long size, TORVATRAWizardPresenter.TORVATRAOperation operation, bool showMessage)
        {
            DriveInfo drive = new DriveInfo(Path.GetPathRoot(Path.GetFullPath(path)));
            if (drive.AvailableFreeSpace >= size)
            {
                return true;
            }
            if (showMessage)
            {
                TORVATRAWizard.ShowErrorBox(
                    LanguageResources.GetString("Error"),
                    LanguageResources.GetString(operation == TORVATRAWizardPresenter.TORVATRAOperation.Install ? "ProblemWithInstallDataModels" : "ProblemWithCreatingCDM"),
                    LanguageResources.GetString(operation == TORVATRAWizardPresenter.TORVATRAOperation.Install ? "NotEnoughSpaceWhileInstalling" : "NotEnoughSpace"));
            }
            return false;
        }
    }
}

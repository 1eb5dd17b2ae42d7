/*
 * Adds a local data model check to the inherited settings-file validation. When the base check
 * fails, it looks for an IEC103_LOCAL data file in the nearest parent DataFileFolder of the
 * proxy's data and sets LocalDatamodelError in the caller's flags if none is found.
 */
using Studio.View.Module.Document.SettingsDocumentWorkers.Validators;
using Studio.View.Module.Document.SettingsDocumentWorkers.Enums;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Workers
{
    public class IEC103SettingsFileValidator : SettingsFileValidator
    {
        public IEC103SettingsFileValidator(AFileSetting fileWrapper, IFileProxy fileProxy, IDataFacade dataFacade) : base(fileWrapper, fileProxy, dataFacade)
        {
        }

        public override bool Check(ref WorkerReadError workerReadError)
        {
            // The local data model is only checked after a failed base check, so a passing base
            // check never adds LocalDatamodelError.
            if (!base.Check(ref workerReadError))
            {
                if (!LocalDatamodelExists(FileProxy))
                {
                    workerReadError |= WorkerReadError.LocalDatamodelError;
                }
            }

            return (workerReadError & WorkerReadError.NoError) == WorkerReadError.NoError;
        }

        /// <summary>
        /// Returns false when the proxy has no data, no DataFileFolder parent is found, or the
        /// folder's Elements is null.
        /// </summary>
        private bool LocalDatamodelExists(IFileProxy settingFileProxy)
        {
            var exists = false;
            if (settingFileProxy.Data != null)
            {
                // Check that the local data file exists
                var dataFileFolder = settingFileProxy.Data.GetFirstParentByType<DataFileFolder>();
                if (dataFileFolder != null && dataFileFolder.Elements != null)
                {
                    foreach (var element in dataFileFolder.Elements)
                    {
                        // The direct cast throws InvalidCastException if any element scanned
                        // before a match is not a DataFile.
                        var datafile = (DataFile) element;
                        if (datafile.DataFileType == DataFileType.IEC103_LOCAL)
                        {
                            exists = true;
                            break;
                        }
                    }
                }
            }

            return exists;
        }
    }
}

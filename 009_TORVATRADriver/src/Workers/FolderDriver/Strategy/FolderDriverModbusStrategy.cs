using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ModelFile.Modbus;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace TORVATRA.Driver.Workers.FolderDriver.Strategy
{
    /// <summary>
    /// Used by Folder Driver to retrieved files's data
    /// </summary>
    public sealed class FolderDriverModbusStrategy : FolderDriverCommonStrategy, Workers.Interface.Strategy.IGetDetailsStrategy, Workers.Interface.Strategy.IStrategy, Workers.Interface.Strategy.IDownloadStrategy
    {
        /// <summary>
        /// Strategy for Modbus types; file instances come from ModbusFileFactory.
        /// </summary>
        public FolderDriverModbusStrategy(SourceTypeEnum sourceType, string rootDirectory, string fileName, Workers.Interface.BackgroundOperation owner)
            : base(sourceType, rootDirectory, fileName, owner)
        {
        }

        #region IGetDetailsStrategy Members


        public void GetDetails(ReadOnlyCollection<IElement> typeList)
        {
            GetDetails(typeList, "Modbus");
        }

        #endregion

        #region IDownloadStrategy Members

        /// <summary>
        /// Default implementation of Download. Download model files selected that
        /// belongs to Modbus Protocol.
        /// </summary>
        /// <param name="modelFiles">List of files to download</param>
        /// <param name="compressed">Says if the file to download is compressed or not</param>
        /// <param name="isInstallAllLanguage">Says if all language directories in model should be installed or just "en"</param>
        public void Download(List<IModelFile> modelFiles, bool compressed, bool isInstallAllLanguage)
        {
            /* Filter files assumed as Modbus Protocol. */
            List<IModelFile> filteredModelFiles = modelFiles.FindAll(Predicates.ModelFileProtocol("Modbus"));

            /* Download */
            Download(filteredModelFiles, compressed, TORVATRA.Driver.Properties.Settings.Default.ModbusPath, isInstallAllLanguage);
        }

        #endregion

        #region CommonDriver Inheritance

        /// <summary>
        /// Create new instance of file depending of the file type
        /// </summary>
        /// <param name="fileType">File Type</param>
        /// <returns>Model File Instance</returns>
        protected override IModelFile CreateNewFile(string fileType)
        {
            // Whatever the factory returns for an unknown type is passed on unchanged.
            return ModbusFileFactory.CreateByFileType(fileType);
        }

        protected override int OnListVersions(List<IElement> elementList, int alreadyProcessed)
        {
            /* Get modbus types. */
            List<IElement> filteredElementList = elementList.FindAll(Predicates.ElementProtocol("Modbus"));

            /* Get type details of each type. */
            this.GetDetails(filteredElementList.AsReadOnly());

            /* Check if work must be canceled. */
            if (this.Owner.CancellationPending)
            {
                return 0;
            }

            /* Get versions. */
            int typeAlreadyProcessed = 0;

            foreach (IType type in filteredElementList)
            {
                typeAlreadyProcessed++;

                /* Notify updating. */
                this.Owner.ReportProgress(alreadyProcessed + typeAlreadyProcessed, Melrovex.Globalization.LanguageResources.GetString("ReadVersionFor") + type.Name);

                /* Include allways not version files. */
                List<IModelFile> noVersionFiles = type.ModelFiles.FindAll(Predicates.NotVersionFile());

                // Keeps an existing "*" list so listing versions twice does not throw.
                if (!type.VersionList.ContainsKey("*"))
                {
                    type.VersionList.Add("*", noVersionFiles);
                }

                /* Get version files. */
                List<IModelFile> versionsFiles = type.ModelFiles.FindAll(Predicates.VersionFiles());
                foreach (IModelFile file in versionsFiles)
                {
                    /* Check if work must be cancelled. */
                    if (this.Owner.CancellationPending)
                    {
                        // Cancelled mid-type: the current type is not counted.
                        return typeAlreadyProcessed - 1;
                    }

                    /* Check if exists a file associated */
                    if (string.IsNullOrEmpty(file.FileSource)) { continue; }

                    /* One file can be supported by many versions. */
                    string fileVersions = file.Version;
                    // "3;4" maps the file under versions "3" and "4"; empty entries are dropped.
                    string[] fileVersionsArray = fileVersions.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                    foreach (string fileVersion in fileVersionsArray)
                    {
                        try
                        {
                            /* If type doesn't have the version available create a new entry for it. */
                            if (!type.VersionList.ContainsKey(fileVersion))
                            {
                                type.VersionList.Add(fileVersion, new List<IModelFile>());
                            }

                            /* Add file to the type version list */
                            type.VersionList[fileVersion].Add(file);
                        }
                        catch (Exception e)
                        {
                            // A failed version is logged and the loop continues.
                            Logger.TORVATRALog.Debug(e.ToString());
                        }

                    }

                }
            }

            // Count of Modbus types processed.
            return typeAlreadyProcessed;
        }

        #endregion

    }
}

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ModelFile.Courier;
using TORVATRA.Driver.Workers.FolderDriver.Strategy;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace TORVATRA.Driver.Workers.FolderDriver.Strategy
{
    /// <summary>
    /// Used by Folder Driver to retrieved files's data
    /// </summary>
    public sealed class FolderDriverCourierStrategy : FolderDriverCommonStrategy, Workers.Interface.Strategy.IGetDetailsStrategy, Workers.Interface.Strategy.IStrategy, Workers.Interface.Strategy.IDownloadStrategy
    {
        /// <summary>
        /// Strategy for types of the Courier protocol; listing, details and download all filter on
        /// the "Courier" protocol name.
        /// </summary>
        public FolderDriverCourierStrategy(SourceTypeEnum sourceType, string rootDirectory, string fileName, Workers.Interface.BackgroundOperation owner)
            : base(sourceType, rootDirectory, fileName, owner)
        {
        }

        #region IGetDetailsStrategy Members

        /// <summary>
        /// Get Courier Details
        /// </summary>
        /// <param name="typeList"></param>
        public void GetDetails(ReadOnlyCollection<IElement> typeList)
        {
            // The protocol name must match the one used by the Download and OnListVersions
            // filters, or details are read for other types.
            GetDetails(typeList, "Courier");
        }

        #endregion

        #region IDownloadStrategy Members
        
        /// <summary>
        /// Default implementation of Download. Download model files selected that
        /// belongs to Courier Protocol.
        /// </summary>
        /// <param name="modelFiles">List of files to download</param>
        /// <param name="compressed">Says if the file to download is compressed or not</param>
        /// <param name="isInstallAllLanguage">Says if all language directories in model should be installed or just "en"</param>
        public void Download(List<IModelFile> modelFiles, bool compressed, bool isInstallAllLanguage)
        {
            /* Filter files assumed as Courier Protocol. */
            List<IModelFile> filteredModelFiles = modelFiles.FindAll(Predicates.ModelFileProtocol("Courier"));
            
            /* Download */
            Download(filteredModelFiles, compressed, TORVATRA.Driver.Properties.Settings.Default.CourierPath, isInstallAllLanguage);
        }

        #endregion

        #region CommonDriver Inheritance

        /// <summary>
        /// Create the fiel instance by the given fileType
        /// </summary>
        /// <param name="fileType">File type to create instance</param>
        /// <returns>Model file instance</returns>
        protected override IModelFile CreateNewFile(string fileType)
        {
            // Unknown or null file types yield null, so callers must handle a null model file.
            IModelFile file = null;
            switch (fileType)
            {
                case "DNP":
                    file = new CourierDNP();
                    break;

                case "GSL":
                    file = new CourierGSL();
                    break;

                case "LNG":
                    file = new CourierLNG();
                    break;

                case "CEL":
                    file = new CourierCEL();
                    break;

                case "PSL":
                    file = new CourierPSL();
                    break;

                case "SET":
                    file = new CourierSET();
                    break;

                case "DBF":
                    file = new CourierDBF();
                    break;

                case "RDF":
                    file = new CourierRDF();
                    break;

                case "ICD":
                    file = new CourierICD();
                    break;
            }

            return file;
        }

        /// <summary>
        /// Returns the number of types fully processed, so the caller can add it to
        /// alreadyProcessed for overall progress.
        /// </summary>
        protected override int OnListVersions(List<IElement> elementList, int alreadyProcessed)
        {
            /* Get courier types. */
            List<IElement> filteredElementList = elementList.FindAll(Predicates.ElementProtocol("Courier"));

            /* Get Details. */
            this.GetDetails(filteredElementList.AsReadOnly());
            
            /* Check if work must be canceled. */
            if (this.Owner.CancellationPending)
            {
                // Cancelled during details reading: no type counts as processed.
                return 0;
            }

            /* Get versions. */
            int typeAlreadyProcessed = 0;

            // Each filtered element is cast to IType; a non-IType element with the Courier
            // protocol throws InvalidCastException here.
            foreach (IType type in filteredElementList)
            {
                // Counted before reporting, so progress for the first type is alreadyProcessed +
                // 1.
                typeAlreadyProcessed++;

                /* Notify updating. */
                this.Owner.ReportProgress(alreadyProcessed + typeAlreadyProcessed, Melrovex.Globalization.LanguageResources.GetString("ReadVersionFor") + type.Name);

                /* Include allways not version files. */
                List<IModelFile> noVersionFiles = type.ModelFiles.FindAll(Predicates.NotVersionFile());
                // Unlike the other protocols, "*" is added without a ContainsKey check, so listing
                // versions twice on the same type throws ArgumentException.
                type.VersionList.Add("*", noVersionFiles);

                /* Get version files. */
                List<IModelFile> versionsFiles = type.ModelFiles.FindAll(Predicates.VersionFiles());
                foreach (IModelFile file in versionsFiles)
                {
                    /* Check if work must be cancelled. */
                    if (this.Owner.CancellationPending)
                    {
                        // The current type is unfinished, so it is not counted; e.g. cancelling
                        // inside the third type returns 2.
                        return typeAlreadyProcessed - 1;
                    }

                    /* Check if exists a file associated */
                    if (string.IsNullOrEmpty(file.FileSource)) { continue; }

                    /* One file can be supported by many versions. */
                    string[] fileVersions = file.Version.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                    // A Version of "1.0;2.0;" gives two keys, "1.0" and "2.0"; the empty trailing
                    // entry is dropped.
                    foreach (string fileVersion in fileVersions)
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
                            // A failure on one version is only logged so the other versions and
                            // files are still listed.
                            Logger.TORVATRALog.Debug(e.ToString());
                        }

                    }

                }
            }

            // Equals the number of Courier types when not cancelled.
            return typeAlreadyProcessed;
        }

        #endregion
    }
}

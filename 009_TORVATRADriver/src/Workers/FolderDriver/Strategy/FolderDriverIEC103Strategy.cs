using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ModelFile.IEC103;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace TORVATRA.Driver.Workers.FolderDriver.Strategy
{
    /// <summary>
    /// Folder Driver Strategy
    /// </summary>
    public sealed class FolderDriverIEC103Strategy : FolderDriverCommonStrategy, Workers.Interface.Strategy.IGetDetailsStrategy, Workers.Interface.Strategy.IStrategy, Workers.Interface.Strategy.IDownloadStrategy
    {

        #region Constructors

        /// <summary>
        /// Strategy for IEC 60870-5-103 types; the protocol name used throughout is "IEC870-5-103".
        /// </summary>
        public FolderDriverIEC103Strategy(SourceTypeEnum sourceType, string rorootDirectory, string fileName, Workers.Interface.BackgroundOperation owner)
            : base(sourceType, rorootDirectory, fileName, owner)
        {
        }

        #endregion

        #region IGetDetailsStrategy Members

        /// <summary>
        /// Get Details
        /// </summary>
        /// <param name="typeList"></param>
        public void GetDetails(ReadOnlyCollection<IElement> typeList)
        {
            GetDetails(typeList, "IEC870-5-103");
        }


        #endregion

        #region IDownloadStrategy Members

        /// <summary>
        /// Download files
        /// </summary>
        /// <param name="modelFiles">List of files to download</param>
        /// <param name="compressed">Says if the file to download is compressed or not</param>
        /// <param name="isInstallAllLanguage">Says if all language directories in model should be installed or just "en"</param>
        public void Download(List<IModelFile> modelFiles, bool compressed, bool isInstallAllLanguage)
        {
            List<IModelFile> filteredModelFiles = modelFiles.FindAll(Predicates.ModelFileProtocol("IEC870-5-103"));

            // Besides the protocol filter, only files passing AllowToInstall are downloaded, which
            // the Courier and Modbus strategies do not apply.
            Download(filteredModelFiles.FindAll(Predicates.AllowToInstall()), compressed, TORVATRA.Driver.Properties.Settings.Default.IEC103Path, isInstallAllLanguage);
        }

        #endregion

        #region CommonDriver Inheritance

        /// <summary>
        /// Is model file related
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        protected override bool IsModelFileRelated(IModelFile file)
        {
            // Without the all-languages option only selected files related to the "en" language
            // are installed.
            return file != null && file.Selected && SelectLanguages.IsRelated(file, "en");
        }

        protected override bool IsModelFileRelated(IModelFile file, bool isInstallAllLanguage)
        {
            if (isInstallAllLanguage)
            {
                // With all languages, any selected file related to any language qualifies.
                return file != null && file.Selected && SelectLanguages.IsRelated(file, true);
            }
            else
            {
                return IsModelFileRelated(file);
            }
        }

        /// <summary>
        /// Create file instance by file type
        /// </summary>
        /// <param name="fileType">File Type</param>
        /// <returns>Model File Instance</returns>
        protected override IModelFile CreateNewFile(string fileType)
        {
            /*	Return error if file type empty. */
            if (string.IsNullOrEmpty(fileType)) { return null; }

            // Matching is case-insensitive, so "bin" and "BIN" both give an IEC103BIN.
            string fileTypeUp = fileType.ToUpper();
            switch (fileTypeUp)
            {
                case "BIN":
                    return new IEC103BIN();

                case "ICD":
                    return new IEC103ICD();

                // Any non-empty unknown type still produces a generic IEC103 file, so this never
                // returns null for non-empty input.
                default: // the other file types included in the model
                    return new IEC103();
            }

        }

        /// <summary>
        /// Get Version list for each Type given in "elementList"
        /// </summary>
        /// <param name="elementList"></param>
        /// <returns></returns>
        protected override int OnListVersions(List<IElement> elementList, int alreadyProcessed)
        {
            /* Filter types depending of protocol */
            List<IElement> filteredElementList = elementList.FindAll(Predicates.ElementProtocol("IEC870-5-103"));

            /* Get type details of each type. */
            this.GetDetails(filteredElementList.AsReadOnly());

            /* Check if work must be canceled. */
            if (this.Owner.CancellationPending)
            {
                return 0;
            }

            /* Get versions for each type. */
            int typeAlreadyProcessed = 0;

            foreach (IType type in filteredElementList)
            {
                typeAlreadyProcessed++;

                /* Notify updating. */
                this.Owner.ReportProgress(alreadyProcessed + typeAlreadyProcessed, Melrovex.Globalization.LanguageResources.GetString("ReadVersionFor") + type.Name);

                /* Include allways not version files. */
                List<IModelFile> noVersionFiles = type.ModelFiles.FindAll(Predicates.NotVersionFile());

                // The guard keeps an existing "*" entry, so repeat listing does not throw; the new
                // no-version files are then not added.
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
                        // The type being processed is not counted when cancelled mid-type.
                        return typeAlreadyProcessed - 1;
                    }

                    /* Check if exists a file associated */
                    if (string.IsNullOrEmpty(file.FileSource)) { continue; }

                    /* One file can be supported by many versions. */
                    string[] fileVersions = file.Version.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                    // Each semicolon-separated version gets its own entry holding the same file
                    // instance.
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
                            // Errors on a single version are logged and skipped.
                            Logger.TORVATRALog.Debug(e.ToString());
                        }

                    }

                }
            }

            // Number of IEC103 types processed, added by the caller to the running progress.
            return typeAlreadyProcessed;
        }

        #endregion


    }
}

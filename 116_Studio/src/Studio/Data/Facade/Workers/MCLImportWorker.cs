/*
 * Imports an MCL model file into an open IEC-103 settings file as a background worker step and
 * writes the result back. OnDoWork runs the base work first, hands off to ProcessSettingFile only
 * when the settings file reports itself opened, and stores that outcome in Succeeded.
 */
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    ///     Worker процесса обработки модели МЭК-103
    /// </summary>
    public class MCLImportWorker : OpeningSettingsFileWorker
    {
        #region Properties

        /// <summary>
        ///     Модель
        /// </summary>
        public string ModelFile { get; set; }

        /// <summary>
        /// Null when SettingFile is not an AIec103File, which ProcessSettingFile checks before any
        /// import.
        /// </summary>
        public AIec103File SettingFileAsIec103File => this.SettingFile as AIec103File;

        #endregion Properties

        #region Constructors

        /// <summary>
        ///     Конструктор
        /// </summary>
        public MCLImportWorker(IDataFacade facade, IFileProxy fileProxy) : base(facade, fileProxy) { }

        #endregion Constructors

        #region OverrideMethods

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // Reset before the check so that a closed file leaves the worker marked as failed.
            this.Succeeded = false;

            if (this.SettingFile.IsOpened())
            {
                this.Succeeded = this.ProcessSettingFile();
            }
        }
        private bool ProcessSettingFile()
        {
            // Guards against a wrong file type, a closed file or an empty model path; nothing is
            // disposed on this path.
            if (this.SettingFileAsIec103File == null || !this.SettingFile.IsOpened() || string.IsNullOrEmpty(this.ModelFile))
            {
                this.ChangeMessage(string.Format("{0}", LanguageResources.GetString("FileIsNotOpenedOrInvalidModel")));
                return false;
            }

            this.ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("MCLImport"), this.SettingFile.FileName));
            // The file is written only after a NoError import, and success also requires Write to
            // return ERR_OK.
            if (this.SettingFileAsIec103File.ImportFromMCLFile(this.ModelFile) == AIec103File.Error.NoError)
            {
                if (this.SettingFile.Write() == (int)AFileIO.tagError.ERR_OK)
                {
                    this.ChangeMessage(string.Format("{0}", LanguageResources.GetString("OperationSuccess")));
                    this.SettingFileAsIec103File.Dispose();
                    return true;
                }
            }
            else
            {
                this.SettingFileAsIec103File.Dispose();
            }

            return false;
        }

        #endregion OverrideMethods
    }
}

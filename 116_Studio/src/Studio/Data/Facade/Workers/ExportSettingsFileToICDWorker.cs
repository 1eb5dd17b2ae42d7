/*
 * Loads an IEC 103 settings file and exports it to an ICD file, as two separate background runs
 * chosen by Mode. A Reading run points the worker's single AIec103File at the path from the file
 * proxy and reads it. A later Exporting run needs that same file still opened and ModelFile set,
 * and passes GenerateConfiguredICD to the export. Each run stores its outcome in Succeeded; with
 * Mode None nothing happens.
 */
using System.ComponentModel;
using System.IO;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.View.Module.Device;
using System.Text;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Worker for exporting protection settings to ICD file.
    /// </summary>
    public class ExportSettingsFileToICDWorker : BackgroundOperation
    {
        #region Enums

        /// <summary>
        /// Worker process mode.
        /// </summary>
        public enum ModeEnum
        {
            /// <summary>
            /// OnDoWork has no branch for None, so Succeeded is not assigned.
            /// </summary>
            None,
            /// <summary>
            /// Reading settings file.
            /// </summary>
            Reading,
            /// <summary>
            /// Exporting settings file to ICD.
            /// </summary>
            Exporting
        }

        #endregion Enums

        /// <summary>
        /// Source of the full path of the settings file; when it is null, reading fails at once.
        /// </summary>
        private Library.IFileProxy mProxy;

        /// <summary>
        /// Constructor.
        /// </summary>
        public ExportSettingsFileToICDWorker( Library.IFileProxy fileProxy )
        {
            Mode        = ModeEnum.None;
            // Created once and kept for the worker's lifetime, so an Exporting run sees whatever
            // the earlier Reading run loaded.
            SettingFile = new AIec103File();
            mProxy      = fileProxy;
        }

        #region Public
        /// <summary>
        /// Get worker mode.
        /// </summary>
        public ModeEnum Mode { get; set; }

        /// <summary>
        /// Settings file.
        /// </summary>
        public AIec103File SettingFile { get; private set; }

        /// <summary>
        /// Model file.
        /// </summary>
        public string ModelFile { get; set; }

        /// <summary>
        /// Generate configured ICD
        /// </summary>
        public bool GenerateConfiguredICD { get; set; }

        #endregion

        #region Protected Override Methods
        /// <summary>
        /// Do work.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnDoWork( DoWorkEventArgs e )
        {
            base.OnDoWork( e );

            // Each branch assigns Succeeded from its method's return value.
            switch ( Mode )
            {
                case ModeEnum.Reading:
                    Succeeded = ProcessReadingSettingFile();
                    break;

                case ModeEnum.Exporting:
                    Succeeded = ProcessExportingSettingFile();
                    break;
            }
        }

        /// <summary>
        /// Raises RunWorkerCompleted event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnRunWorkerCompleted( RunWorkerCompletedEventArgs e )
        {
            try
            {
            }
            finally
            {
                base.OnRunWorkerCompleted( e );
            }
        }
        #endregion Protected Override Methods

        #region Private

        private void OnFileSettingsProgressChanged( object sender, AProgressMonitorEventArgs e )
        {
            if ( IsBusy )
            {
                ReportProgress( e.ProgressCurrent * 100 / e.ProgressMax );
            }
        }

        private bool ProcessExportingSettingFile()
        {
            // Returns false without any message when the file is missing or not opened (a Reading
            // run must succeed first), or when no model file is set.
            if ( (SettingFile == null) || (SettingFile.IsOpened() == false) || string.IsNullOrEmpty( ModelFile ) )
            {
                return false;
            }

            ChangeMessage( string.Format( "{0}: {1}...", LanguageResources.GetString( "ExportICD" ), Path.Combine( SettingFile.FilePath, SettingFile.FileName ) ) );

            // Only Success counts; any other error value just returns false, with no message from
            // this method.
            AIec103File.Error result = SettingFile.ExportToICDFile( ModelFile, GenerateConfiguredICD );
            if ( result == AIec103File.Error.Success )
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        private bool ProcessReadingSettingFile()
        {
            bool isSuccessfull = false;

            if ( ( mProxy == null ) || ( SettingFile == null ) )
            {
                return isSuccessfull;
            }

            ChangeMessage( string.Format( "{0}: {1}", LanguageResources.GetString( "OpeningSettingsFile" ), mProxy.Path ) );

            SettingFile.FilePath = Path.GetDirectoryName( mProxy.Path );
            SettingFile.FileName = Path.GetFileName( mProxy.Path );

            // A return of 0 is success. Any other value is shown in square brackets after the
            // failure text, and -503 also emits the OutOfMemory message before it.
            int ret = SettingFile.Read();

            if ( ret == 0 )
            {
                ChangeMessage( string.Format( "{0}", LanguageResources.GetString( "OperationSuccess" ) ) );
                isSuccessfull = true;
            }
            else
            {
                if ( ret == -503 )
                {
                    ChangeMessage( LanguageResources.GetString( "OutOfMemory" ) );
                }
                ChangeMessage( string.Format( "{0} [{1}]", LanguageResources.GetString( "OperationFail" ), ret ) );
            }
            return isSuccessfull;
        }
        #endregion Private
    }
}

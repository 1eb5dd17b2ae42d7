/*
 * Extracts disturbance records from an IEC 103 device by plugging an AIec103DRFile into the
 * ExtractDRWorker flow. The overrides supply the IEC 103 steps for listing, fetching, naming,
 * saving and cleaning up records. The constructor prepares the file object and hands the telegram
 * directory to the native IEC 103 library. Each record fetch reopens the event survey, rereads the
 * list and then asks the user for a comment. Driver return code 4 counts as a successful save and,
 * after a save, switches the success message to a warning variant.
 */
using System;
using System.ComponentModel;
using System.IO;

using Melrovex.Globalization;

using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Model.Configuration;

using Studio.View.Module.Device;
using Studio.Settings.Properties;


namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Worker for extracting DR from IEC103 device.
    /// </summary>
    public class ExtractIEC103DRWorker : ExtractDRWorker
    {
        #region Ctor

        /// <summary>
        /// externalDMPath defaults to an empty string and is passed unchanged to the file's
        /// external data model setting.
        /// </summary>
        public ExtractIEC103DRWorker( string resultPath, 
                                      IDataFacade facade, 
                                      DataDevice device,
                                      IFileFolderProxy folderProxy, 
                                      IFilesManager filesManger,
                                      string telegramDirectory,
                                      string externalDMPath = "" )
            : base( resultPath, facade, device, folderProxy, filesManger )
        {
            // The worker owns this file object; Dispose tears down its event survey and releases
            // it.
            mFile                   = new AIec103DRFile();

            mFile.ProgressChanged   += OnFileProgressChanged;

            mFile.Type              = device.Type;
            mFile.Model             = device.Model;
            mFile.Language          = device.Language;

            mFile.FilePath          = ResultPath;
            // The start time becomes the default file name, formatted with the IEC 103 date-time
            // pattern.
            mFile.FileName          = DateTime.Now.ToString( Iec103Constants.DATE_TIME_TO_FILENAME_FORMAT );
          
            // The native call takes an ANSI char pointer, so the string is copied to unmanaged
            // memory. The buffer is freed right after the call returns.
            IntPtr telegramDirectoryAnsi = System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi( telegramDirectory );
            unsafe { AIec103FileDll.Iec103SetIEDTelegramDirectory( (sbyte*)telegramDirectoryAnsi ); }
            System.Runtime.InteropServices.Marshal.FreeHGlobal( telegramDirectoryAnsi );

            (mFile as AIec103DRFile).InitEventSurvey();
            (mFile as AIec103DRFile).SetExternalDatamodelPath( externalDMPath );

            // Disables the base worker's list refresh after a save.
            RefreshListAfterSave = false;

            // Registers the IEC 103 date-time pattern as an accepted input format for file names.
            FileNameInputFormats.Add( Iec103Constants.DATE_TIME_FILENAME_INPUT_FORMAT );
        }
        #endregion Ctor

        #region Abstract Wrapper override

        /// <summary>
        /// The event survey is disposed before the file itself. mFile is set to null so later
        /// SetUserComment calls do nothing, and base disposal runs in finally even if cleanup
        /// throws.
        /// </summary>
        protected override void Dispose( bool disposing )
        { 
             try
             {
                if ( disposing )
                 {
                     // dispose
                    if ( mFile != null )
                    {
                        AIec103DRFile file = mFile as AIec103DRFile;
                        if ( file != null )
                        {
                            file.DisposeEventSurvey();
                        }
                        mFile.Dispose();
                    }
                    mFile = null;
                }
             }
             finally
             {
                 base.Dispose( disposing );
             }
        }

        /// <summary>
        /// Read disturbances list from device.
        /// </summary>
        protected override bool OnLoadList()
        {
            // True only when the file is an AIec103DRFile and the native list read returns 0.
            AIec103DRFile file  = mFile as AIec103DRFile;
            return ( file     != null ) &&
                   ( file.ReadDisturbancesList() == 0 );
        }

        /// <summary>
        /// Read a disturbance from device and clear the remote list.
        /// </summary>
        protected override IDisturbance GetSingleDRObject()
        {
            AIec103DRFile file    = mFile as AIec103DRFile;
            file.DisposeEventSurvey();
            // Before every record, the survey is torn down, started again and the list reread; a
            // nonzero result from either step returns null instead of a record.
            if ( file.InitEventSurvey() != 0 )
            {
                return null;
            }
            if ( file.ReadDisturbancesList() != 0 )
            {
                return null;
            }
            // The record returned is the current ContextObject cast to AIec103DR.
            AIec103DR context = ContextObject as AIec103DR;
            string deviceInfo = String.Empty;
            // Only with a predefined comment is the dialog given a path-like text: device name,
            // the localized records label and the record title, joined by backslashes.
            if ( AskForPredefinedComment == true )
            {
                deviceInfo = string.Format( "{0}\\{1}\\{2}", mDevice.Name, LanguageResources.GetString( "DisturbanceRecords" ), context.Title );
            }

            using ( UserCommentDialog dialog = new UserCommentDialog( AskForPredefinedComment, UserCommentDialog.FileType.Comtrade, deviceInfo ) )
            {
                dialog.CenterParent = true;
                // The comment is stored on the file only when the user confirms; cancelling keeps
                // any previous comment.
                if ( dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK )
                {
                    SetUserComment( dialog.UserComment );
                }
            }

            return context;
        }

        public override string EstablishDRFileName( string title )
        {
            int         idx             = 0;
            string      devLocation     = string.Empty;
            string      fileName        = string.Empty;

            // When the setting is on and the device reports a location, it is appended after a
            // space.
            if (Studio.Settings.Properties.Settings.Default.ComtradeAddLocationToFileName == true)
            {
                devLocation = GetOnlineCellValueDeviceLocation();
                if ( !String.IsNullOrEmpty( devLocation ) )
                {
                    devLocation = " " + devLocation;
                }
            }
            // Tries suffix index 0, 1, 2 and so on until no .cfg file with that name exists in
            // ResultPath, so an existing record is never overwritten by name.
            while ( true )
            {
                fileName = string.Format( "{0}{1}{2}.cfg", TitleToFileName( title ), GetFileSufix( idx ), devLocation );
                if ( System.IO.File.Exists( Path.Combine( ResultPath, fileName ) ) == false )
                {
                    break;
                }

                idx++;
            }
           
            // Returns the chosen name without the .cfg extension; callers add their own
            // extensions.
            return Path.GetFileNameWithoutExtension( fileName);
        }

        /// <summary>
        /// On save operate.
        /// </summary>
        protected override bool OperateOnSaveDRResult( AFileDR file, bool writeSingleDRStatus, bool canceled )
        {
            // DR 4 = OK but the energy was insufficient.
            // this is fixed by the IEC 103 firmware documentation
            if ( WriteSingleDRReturnCode == 4 )
            {
                // Code 4 overrides whatever status was passed in, so the base class treats the
                // save as successful.
                writeSingleDRStatus = true;
            }

            return base.OperateOnSaveDRResult( file, writeSingleDRStatus, canceled );
        }

        /// <summary>
        /// Clean up resources.
        /// </summary>
        protected override void OnSaveDRCleanup( AFileDR file )
        {
            // remove .sfd file, maybe truncated by user cancel
            string fileName = Path.Combine( file.FilePath, file.FileName + ".sfd" );

            // The protocol type is passed to the files manager so it can find the related files.
            int protocolType = FileFolderProxy.TypedData.ProtocolType;

            // File.Delete throws when the directory is missing but not when only the file is
            // missing, so the directory check guards both deletions.
            if ( Directory.Exists( file.FilePath ) )
            {
                mFilesManager.DeleteRelatedFiles( fileName, protocolType );

                System.IO.File.Delete( fileName );
            }

            base.OnSaveDRCleanup( file );
        }

        protected override void OnRunWorkerCompleted( RunWorkerCompletedEventArgs e )
        {
            try
            {
                // reset 'status success' to an initial message so in case of cancelling
                // we see message without 'operation success with warning'
                StatusSuccessIdToDefault();
                // The default success text is restored first, so runs that are not saves, and
                // cancelled runs, never show the warning variant.
                if ( WorkMode != DRWorkModeEnum.Save )
                {
                    return;
                }

                // Runs only for Save mode; base completion runs in finally whatever happens here.
                SetupStatusesIdAfterDRSave();
            }
            finally
            {
                base.OnRunWorkerCompleted( e );
            }
        }

        // sets the default success message status identifier
        private void StatusSuccessIdToDefault()
        {
            StatusSuccessId = "OperationSuccess";
        }

        // sets success status id taking in account WriteSingleDRReturnCode value
        private void SetupStatusesIdAfterDRSave()
        {
            // sets StatusSuccessId based on DR return code
            if ( Succeeded )
            {
                // return code 4 means 'everything OK but there was some warning'
                // the warning is that DR was not stored to device flash memory due to lack of power/energy
                // take in account is that when all DRs from device have been read
                // this code is returned even if there was no warning
                if ( WriteSingleDRReturnCode == 4 )
                {
                    // Used when the save succeeded and the last write returned 4.
                    StatusSuccessId = "OperationSucccessWithWarning";
                }
                else
                {
                    // set back to initial
                    StatusSuccessIdToDefault();
                }
            }
        }

        private string GetOnlineCellValueDeviceLocation()
        {
            string  location    = string.Empty;

            unsafe
            {
                sbyte* loc = null;

                // The native call sets a pointer to a char string and returns 0 on success;
                // otherwise the location stays empty.
                if ( AIec103FileDll.Iec103GetOnlineCellValueDeviceLocation( &loc ) == 0 )
                {
                    // new string(sbyte*) reads up to the terminating zero; surrounding whitespace
                    // is trimmed so the file name gets no stray spaces.
                    location = new string( loc ).Trim();
                }
            }
            
            return location;
        }

        public void SetUserComment( string comment )
        {
            // Has no effect once the worker is disposed, because mFile is then null.
            if ( mFile != null )
            {
                mFile.UserComment = comment;
            }
        }
        #endregion Wrapper override
    }
}

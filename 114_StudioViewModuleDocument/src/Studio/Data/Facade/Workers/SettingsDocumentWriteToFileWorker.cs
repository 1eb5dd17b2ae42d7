/*
 * Writes a settings file in the background and reports the result back to the document view that
 * started it. The constructor sends file progress to the view and registers the worker's Cancel
 * with it. OnDoWork forces the write and records success when the driver returns 0.
 * OnRunWorkerCompleted marks the document as unmodified on success, or shows a failure or abort
 * message, then updates the view and closes it if the write was cancelled.
 */
using System;
using System.ComponentModel;

namespace Studio.Data.Facade.Workers
{
    using Melrovex.Globalization;

    using Studio.Data.Driver.File;
    using Studio.Logger;

    internal class SettingsDocumentWriteToFileWorker : SettingsDocumentFileWorker
    {
        private MarkAsNonModified mMarkAsNonModifiedMehod;
        private View.Module.Document.SettingsDocument mViewInstance;

        public SettingsDocumentWriteToFileWorker(AFileSetting fileWrapper, View.Module.Document.SettingsDocument viewInstance, MarkAsNonModified markAsSavedMethod)
            : base(fileWrapper, viewInstance.SetProgress)
        {
            this.mViewInstance = viewInstance;
            // Registers this worker's Cancel with the view, so cancelling from the document stops
            // this write.
            this.mViewInstance.SetupCancel(this.Cancel);
            this.mMarkAsNonModifiedMehod = markAsSavedMethod;
        }

        #region Protected methods

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            int workerAnswer = -1;

            // Connects file progress to the view for the length of the write; OnRunWorkerCompleted
            // disconnects it.
            this.BindSettingsFileWithProgress( true );

            try
            {
                workerAnswer = this.FileSetting.ForceWrite( );
                // A return value of 0 means the write succeeded. If an exception is thrown,
                // Succeeded is not set here and the result stays -1.
                this.Succeeded = ( workerAnswer == 0 );
            }
            catch(Exception ex)
            {
                EventLogger.Instance.WriteException( ex );
            }
            finally
            {
                if(this.CancellationPending)
                {
                    e.Cancel = true;
                }

                e.Result = workerAnswer;
            }

            base.OnDoWork( e );
        }

        protected override void OnRunWorkerCompleted( RunWorkerCompletedEventArgs e )
        {
            string doneMessage = String.Empty;

            // Success is checked before cancellation, so a write that finished is treated as saved
            // even if cancel was requested. Otherwise the message tells a plain failure apart from
            // a cancelled one.
            if(this.Succeeded)
            {
                // Note: Mark settings document as not modified.
                if ( this.mMarkAsNonModifiedMehod != null )
                {
                    this.mMarkAsNonModifiedMehod( );
                }
            }
            else if ( e.Cancelled == false )
            {
                doneMessage = LanguageResources.GetString( "CannotWriteFile" );
            }
            else
            {
                doneMessage = LanguageResources.GetString( "OperationAborted" );
            }
            if ( this.FileSetting != null )
            {
                // Clears the file's cancel state so a later operation on the same file does not
                // start out cancelled.
                this.FileSetting.ResetCancel( );
            }
            this.mViewInstance.SetViewState( this.Succeeded , doneMessage , true );
            if(e.Cancelled)
            {
                // A cancelled write closes the document view after its state has been updated.
                this.mViewInstance.Close( ); 
            }
            this.BindSettingsFileWithProgress( false );
            
            base.OnRunWorkerCompleted( e );
        }

        #endregion
    }
}

/*
 * Copies setting values from source elements to the target elements at the same positions, as a
 * background operation, with the clipboard doing each single copy. StartWork counts the setting
 * leaves first, so the progress percentage and the final outcome can be measured against that
 * count. CopySettings and CopySettingsCollection then walk both trees in step by child index.
 * CopySetting moves the shared counters: progress goes up for every visited setting, and the
 * success count goes up only for settings copied or skipped as invisible. Comparing the success
 * count with the total at the end picks Failed, Successfully or SuccessfullyWithWarnings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Studio.Data.Facade.Workers
{
    using Melrovex.Globalization;

    using Studio.Data.Driver;
    using Studio.Data.Driver.File.Iec103;
    using Studio.Data.Driver.File.Modbus;
    using Studio.Data.Driver.Courier;
    using Studio.Logger;
    using Studio.View.Module.Document.SettingsDocumentClipboards;

    public class SettingsDocumentCopyWorker : BackgroundOperation
    {
        /// <summary>
        /// Total number of setting leaves under the source elements, set by StartWork before
        /// copying starts; it is the divisor for progress.
        /// </summary>
        int mElementsToCopy;
        int mElementProgress;
        int mElementsCopiedSuccessfully;

        List<ISettingElement> mSourceElements;
        List<ISettingElement> mTargetElements;

        SettingsDocumentClipboard mClipboard;

        /// <summary>
        /// The source and target lists are paired by index, so both must list matching elements in
        /// the same order.
        /// </summary>
        public SettingsDocumentCopyWorker( List<ISettingElement> sourceElements, List<ISettingElement> targetElements, SettingsDocumentClipboard clipboard ) : base( )
        {
            mSourceElements = sourceElements;
            mTargetElements = targetElements;

            this.mClipboard = clipboard;
        }

        #region Protected methods

        protected override void OnDoWork( DoWorkEventArgs e )
        {
            try
            {
                // Any exception escaping the copy is logged and turns the run into a failure, and
                // the base handler still runs from finally.
                this.StartWork( );
            }
            catch ( Exception ex )
            {
                EventLogger.Instance.WriteException( ex );
                this.Succeeded = false;
            }
            finally
            {
                base.OnDoWork( e );
            }
        }

        protected override void OnRunWorkerCompleted( RunWorkerCompletedEventArgs e )
        {
            try
            {
                if ( this.Canceled )
                {
                    string strCanceled = LanguageResources.GetString( "OperationCancelled" );

                    this.ChangeMessage( strCanceled );
                }
            }
            finally
            {
                base.OnRunWorkerCompleted( e );

                // Runs after the base handler, so on success this message replaces whatever
                // StartWork last showed and adds the copying disclaimer.
                if ( this.Succeeded )
                {
                    string strSuccess = String.Format( "{0}. {1}", LanguageResources.GetString( "OperationSuccess" ), LanguageResources.GetString( "CopyingDisclaimer" ) );

                    this.ChangeMessage( strSuccess, true );
                }
            }
        }

        protected override void OnRunWorkerCanceled( )
        {
            base.OnRunWorkerCanceled( );
        }

        #endregion Protected methods

        #region Private methods

        private void UpdateProgress( )
        {
            // Integer percentage, for example 3 of 8 settings gives 300 / 8 = 37. With nothing to
            // copy, the division is skipped and 100 is reported.
            this.ReportProgress( mElementsToCopy > 0 ? mElementProgress * 100 / mElementsToCopy : 100 );
        }

        private void StartWork( )
        {
            // Just to be sure...
            this.Canceled = false;

            // Without both lists nothing can be paired, so the run fails before any counting or
            // messages.
            if ( mSourceElements == null || mTargetElements == null )
            {
                this.Succeeded = false;

                return;
            }

            this.ChangeMessage( String.Format( "{0}...", LanguageResources.GetString( "CopyingData" ) ) );

            mElementsToCopy = this.CalculateSettingsNumber( mSourceElements );
            mElementProgress = 0;

            this.CopySettings( );

            // The zero check comes first, so a run with no settings at all, or one where
            // CopySettings returned early on a length mismatch, ends as Failed rather than
            // Successfully. A partial copy, including one stopped by cancellation, counts as
            // success with warnings.
            if ( mElementsCopiedSuccessfully == 0 )
            {
                this.Succeeded = false;
                this.Status = BackgroundOperationStatus.Failed;

                this.ChangeMessage( String.Format( "{0}.", LanguageResources.GetString( "OperationFail" ) ) );
            }
            else if ( mElementsCopiedSuccessfully == mElementsToCopy )
            {
                this.Succeeded = true;
                this.Status = BackgroundOperationStatus.Successfully;

                this.ChangeMessage( String.Format( "{0}.", LanguageResources.GetString( "OperationSuccess" ) ) );
            }
            else
            {
                this.Succeeded = true;
                this.Status = BackgroundOperationStatus.SuccessfullyWithWarnings;

                this.ChangeMessage( String.Format( "{0}.", LanguageResources.GetString( "OperationEndedWithWarnings" ) ) );
            }
        }

        #region Copying

        private int CopySettings( )
        {
            // Elements are paired by position, so lists of different length are rejected and
            // nothing is copied.
            if ( mSourceElements.Count != mTargetElements.Count )
            {
                return -1;
            }

            this.UpdateProgress( );

            for ( int i = 0; i < mSourceElements.Count; i++ )
            {
                if ( this.CancellationPending )
                {
                    return 0;
                }

                // The source element's type picks the branch, and the target is cast to the same
                // interface. A target of another kind becomes null, which CopySetting reports as
                // unavailable and CopySettingsCollection skips.
                if ( mSourceElements[i] is ISetting )
                {
                    this.CopySetting( mTargetElements[i] as ISetting, mSourceElements[i] as ISetting );
                }
                else if ( mSourceElements[i] is ISettingsCollection )
                {
                    this.CopySettingsCollection( mTargetElements[i] as ISettingsCollection, mSourceElements[i] as ISettingsCollection );
                }
            }

            return 0;
        }

        private void CopySetting( ISetting destination, ISetting source )
        {
            // Progress counts every visited setting, whether or not the copy succeeds, so it
            // reaches 100 when all settings have been visited.
            mElementProgress++;

            this.UpdateProgress( );

            // An invisible source setting is counted as copied without touching the destination,
            // so hidden settings do not turn the result into a warning.
            if ( source.Visible == false )
            {
                mElementsCopiedSuccessfully++;
            }
            else
            {
                string currentSettingAddress = this.GetSettingFullName( source );

                this.ChangeMessage( LanguageResources.GetString( "Copying" ) + ": " + currentSettingAddress + "..." );

                // The checks run in order and stop at the first one that fails: missing or hidden
                // destination, read-only destination, incompatible logic items, and only then the
                // actual copy. A failed check leaves the success count unchanged.
                if ( destination == null || destination.Visible == false )
                {
                    this.ChangeMessage( String.Format( "{0}. {1}.", LanguageResources.GetString( "CannotCopySetting" ), LanguageResources.GetString( "DestinationElementIsNotAvailable" ) ) );
                }
                else if ( destination.Enabled == false )
                {
                    this.ChangeMessage( String.Format( "{0}. {1}.", LanguageResources.GetString( "CannotCopySetting" ), LanguageResources.GetString( "DestinationElementIsReadOnly" ) ) );
                }
                else if ( mClipboard.ChceckLogicCompatibility( destination, source ) == false )
                {
                    this.ChangeMessage( String.Format( "{0}. {1}.", LanguageResources.GetString( "CannotCopySetting" ), LanguageResources.GetString( "OneOrMoreLogicItemsAreNotAvailableForDestinationSetting" ) ) );
                }
                else if ( mClipboard.CopySetting( destination, source ) )
                {
                    mElementsCopiedSuccessfully++;
                }
                else
                {
                    this.ChangeMessage( String.Format( "{0}.", LanguageResources.GetString( "CannotCopySetting" ) ) );
                }
            }
        }

        private string GetSettingFullName( ISetting setting )
        {
            if ( setting == null )
            {
                return string.Empty;
            }

            string cellAddress = FormatCellAddress( setting );

            // Builds the text shown in the progress message: the cell address, then the parent
            // name if there is one, then the setting name, all trimmed.
            return ( setting.Parent != null
                   ? cellAddress + " " + setting.Parent.Name.Trim( ) + " " + setting.Name.Trim( )
                   : cellAddress + " " + setting.Name.Trim( ) );
        }

        private string FormatCellAddress( ISetting setting )
        {
            if ( setting == null )
            {
                return string.Empty;
            }

            // The default pattern is the same as the one for IEC 103 settings. For example, column
            // 10 and row 5 give "010.005", while a Courier setting gives "0A.05".
            string format = "{0:D3}.{1:D3}";

            if ( setting is AIec103Setting )
            {
                format = "{0:D3}.{1:D3}";
            }
            else if ( setting is AModbusSetting )
            {
                // Only the column appears in the Modbus pattern, so the row is ignored; column 10
                // gives "000A".
                format = "{0:X4}";
            }
            else if ( setting is ACourierSetting )
            {
                format = "{0:X2}.{1:X2}";
            }

            return String.Format( format, setting.Column, setting.Row );
        }

        private void CopySettingsCollection( ISettingsCollection destination, ISettingsCollection source )
        {
            for ( int i = 0; i < source.Count; i++ )
            {
                if ( this.CancellationPending )
                {
                    return;
                }

                // With a null destination, every child of this collection is skipped. Its settings
                // are then never counted as copied, so the run ends with warnings or fails.
                if ( destination != null )
                {
                    // The description is copied on every pass of the loop, so an empty source
                    // collection never copies its description.
                    destination.Description = source.Description;

                    ISettingElement sourceChild     = source     .GetChild( i );
                    ISettingElement destinationChild = destination.GetChild( i );

                    if ( sourceChild is ISetting )
                    {
                        this.CopySetting( destinationChild as ISetting, sourceChild as ISetting );
                    }
                    else if ( sourceChild is ISettingsCollection )
                    {
                        this.CopySettingsCollection( destinationChild as ISettingsCollection, sourceChild as ISettingsCollection );
                    }
                }
            }
        }

        private int CalculateSettingsNumber(List<ISettingElement> settings)
        {
            int total = 0;

            // Only ISetting leaves are counted, found by recursing into collections. Other element
            // types are ignored here, just as CopySettings ignores them.
            foreach(var tmp in settings)
            {
                if(tmp is ISetting)
                {
                    total++;
                }
                else
                {
                    var tmpC = tmp as ISettingsCollection;

                    if(tmpC != null)
                    {
                        total += this.CalculateSettingsNumber(tmpC);
                    }
                }
            }

            return total;
        }

        /// <summary>
        /// A null collection counts as zero, because the list overload passes on a collection found
        /// by an "as" cast.
        /// </summary>
        private int CalculateSettingsNumber( ISettingsCollection settings )
        {
            if ( settings == null )
            {
                return 0;
            }

            int settingsNumber = 0;

            for ( int i = 0; i < settings.Count; i++ )
            {
                ISettingElement child = settings.GetChild( i );

                if ( child is ISetting )
                {
                    settingsNumber++;
                }
                else if ( child is ISettingsCollection )
                {
                    settingsNumber += this.CalculateSettingsNumber( child as ISettingsCollection );
                }
            }

            return settingsNumber;
        }

        #endregion Copying

        #endregion Private methods
    }
}

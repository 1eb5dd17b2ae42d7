using System;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Settings.SettingsConvert
{
    #region Interface
 
    /// <summary>
    /// Converts settings documents into a destination folder. The message, cancellation and
    /// progress callbacks must be set before Convert runs.
    /// </summary>
    public interface ISettingsDocumentsConverter
    {
        #region Properties

        /// <summary>
        /// Gets a value indicating if the convert operation has generated conversion warnings operation or not.
        /// Note: this property will return true in case any item or parameter does not exists in new setting version.
        /// </summary>
        bool ConversionGeneratedWarnings { get; }

        /// <summary>
        /// Textual description about convert operation. This will be populated only if ConvertOperationGeneratedWarnings = true.
        /// </summary>
        string TextRepresentation { get; }

        /// <summary>
        /// Cancellation event handler. The invoking code may provide an event handler
        /// for this event in case the user pressed 'CANCEL' button.
        /// </summary>
        EventHandler CancellationEventHandler
        {
            get;
            set;
        }

        #endregion

        /// <summary>
        /// Returns true when the conversion completes. Warnings do not make it return false; they
        /// are reported through ConversionGeneratedWarnings instead.
        /// </summary>
        bool Convert(string dstFolderPath);
        void SetMessageDelegate(ChangeMessageDelegate del);
        void SetCancellationDelegate(CancellationDelegate del);
        void SetIncrementProgressDelegate(IncrementProgressDelegate del);
        /// <summary>
        /// Makes a converter with the same setup for another source file, so each file is converted
        /// by its own instance.
        /// </summary>
        ISettingsDocumentsConverter Clone(DataFile newSrcFile);
    }
    
    #endregion
}

using System;

using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.View.Library;

namespace Studio.View.Module.Document.Analyzers
{
    /// <summary>
    /// The SettingsDocumentHeaderAnalyser class is a class that 
    /// represents the head analyser of the settings document.
    /// </summary>
    public class SettingsDocumentHeaderAnalyser
    {
        #region Attributes
        private string                      mCurrentCommentBuffer   = null;
        #endregion
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="SettingsDocumentHeaderAnalyser"/> class.
        /// </summary>
        public SettingsDocumentHeaderAnalyser()
        {
            // The buffer starts empty rather than null, so CheckHeader treats an empty file header
            // as unmodified.
            this.mCurrentCommentBuffer = "";
        }
        #endregion
        #region Properties
        /// <summary>
        /// Sets the comment buffer.
        /// </summary>
        public void SetCommentBuffer( string newCommentText )
        {
            this.mCurrentCommentBuffer = newCommentText;
        }
        #endregion
        #region Public methods
        /// <summary>
        /// Gets the header of the settings file.
        /// </summary>
        /// <param name="settingsFile">The settings file.</param>
        public void UpdateSettingsHeader(AFileSetting settingsFile)
        {
            if (settingsFile != null)
            {
                // A null settings file is ignored and nothing is updated.
                settingsFile.UserHeaderDescription = this.mCurrentCommentBuffer;
            }
        }
        /// <summary>
        /// Checks the header.
        /// </summary>
        /// <param name="settingsFile">The settings file.</param>
        /// <returns>True if header has been modified.</returns>
        public bool CheckHeader(AFileSetting settingsFile)
        {
            bool result = false;
            if (settingsFile != null)
            {
                if (string.IsNullOrEmpty(settingsFile.UserHeaderDescription))
                {
                    if (!string.IsNullOrEmpty(this.mCurrentCommentBuffer))
                    {
                        result = true;
                    }
                }
                else
                {
                    if (!settingsFile.UserHeaderDescription.Equals(this.mCurrentCommentBuffer))
                    {
                        result = true;
                    }
                }
            }
            return result;
        }
        #endregion
    }
}

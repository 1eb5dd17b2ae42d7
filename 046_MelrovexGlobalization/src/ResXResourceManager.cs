using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Resources;
using System.Reflection;
using System.IO;
using System.Globalization;

namespace Melrovex.Globalization
{
    /// <summary>
    /// Resource Manager implementation based on ResX Files
    /// </summary>
    public class ResXResourceManager : IDisposable, IResourceManager
    {
        #region Internal Members

        private ResXResourceSet mResXSet = null;

        #endregion

        #region Public Members

        /// <summary>
        /// Indicates whether the object was correctly initialized
        /// </summary>
        public bool IsInitialized
        {
            get
            {
                return mResXSet != null;
            }
        }

        #endregion


        private string mLanguageCode = string.Empty;
        private string mResourceFileName = string.Empty;

        /// <summary>
        /// Object initializer
        /// </summary>
        /// <param name="languageCode">The language code of the requested language (ex. fr, en, jp, ...)</param>
        public ResXResourceManager(string languageCode, string resourceFile)
        {
            mLanguageCode = languageCode;
            mResourceFileName = resourceFile;
            LoadLanguageFile();
        }

        /// <summary>
        /// Looks for the file at &lt;program folder&gt;/&lt;language code&gt;/&lt;resource
        /// file&gt;, for example "fr/Strings.resx" beside the entry executable.
        /// </summary>
        private void LoadLanguageFile()
        {
            // The current directory is used only when there is no entry assembly, such as when
            // hosted by unmanaged code.
            string runningPath = Environment.CurrentDirectory;
            System.Reflection.Assembly assembly = Assembly.GetEntryAssembly();

            if (assembly != null)
            {
                runningPath = Path.GetDirectoryName(assembly.Location);
            }
            string mAbsolutePath = Path.Combine(runningPath, mLanguageCode);
            mAbsolutePath = Path.Combine(mAbsolutePath, mResourceFileName);

            // A missing file leaves the manager uninitialized; lookups then return the error text
            // instead of throwing.
            if (!File.Exists(mAbsolutePath))
            {
                return;
            }

            // Indicates if some sets were already loaded
            // in this case, the old set object shall be disposed
            if (mResXSet != null)
                mResXSet.Dispose();

            // The Language file has been found,
            // load a new ResX Set 
            mResXSet = new ResXResourceSet(mAbsolutePath);
        }

        /// <summary>
        /// Get the value stored (with certain key)
        /// </summary>
        /// <returns>The value found for the specified key</returns>
        private string GetStringBase(string key)
        {
            // The Resource Manager is not initialized.
            if (mResXSet == null)
            {
                // Return an error string to the base provider
                return string.Format(CultureInfo.InvariantCulture, "TransError: {0}", key);
            }

            // The resource manager is initialized
            // Ask String from base resource manager
            return mResXSet.GetString(key, true);
        }

        #region IDisposable Implementation
        /// <summary>
        /// Releases the loaded resource set
        /// </summary>
        public void Dispose()
        {
            try
            {
                Dispose(true);
            }
            finally
            {
                GC.SuppressFinalize(this);
            }
        }

        /// <summary>
        /// Releases the loaded resource set
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (mResXSet != null)
                {
                    mResXSet.Close();
                    mResXSet.Dispose();
                    mResXSet = null;
                }
            }
        }

        #endregion

        #region Public Members

        /// <summary>
        /// Get the value stored (with certain key)
        /// </summary>
        /// <returns>The value found for the specified key</returns>
        public string GetString(string key)
        {
            // A null result means the set is loaded but has no entry for the key.
            string returnValue = GetStringBase(key);

            if (returnValue == null)
            {
                // Retries without the first ampersand, so a menu text such as "&File" can reuse
                // the entry for "File".
                if (key.Contains("&"))
                {
                    int ampPos = key.IndexOf("&", StringComparison.OrdinalIgnoreCase);
                    string newKey = key.Remove(ampPos, 1);

                    returnValue = GetStringBase(newKey);

                    // The ampersand goes back at its original index, e.g. "Fichier" for "&File"
                    // becomes "&Fichier"; a shorter translation gets it at its end instead.
                    if (returnValue != null)
                        returnValue = returnValue.Insert(Math.Min(ampPos, returnValue.Length), "&");
                }
            }

            // With no translation the key itself is shown, so untranslated texts still appear
            // readable.
            if (returnValue == null)
                return key;

            return returnValue;
        }

        #endregion
    }
}

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Base for a single probe. Collect returns one title/message pair. LogValueOnSuccess may hold
    /// a {0} placeholder for the collected value.
    /// </summary>
    public abstract class CollectorItemInfo
    {
        #region Fileds
        protected string mLogKey;
        protected string mLogValueOnSuccess;
        protected string mLogValueOnFailure;
        #endregion

        #region Methods
        // Must define this method in inherited class, make the return value as log value.
        public abstract KeyValuePair<string,string> Collect();
        #endregion

        #region Properties
        public string LogKey
        {
            get { return mLogKey; }
            set { mLogKey = value; }
        }

        public string LogValueOnSuccess
        {
            get { return mLogValueOnSuccess; }
            set { mLogValueOnSuccess = value; }
        }

        public string LogValueOnFailure
        {
            get { return mLogValueOnFailure; }
            set { mLogValueOnFailure = value; }
        }
        #endregion
    }

    /// <summary>
    ///     Collects information of the registry
    /// </summary>
    public class CollectorRegistryInfo : CollectorItemInfo
    {
        #region Fileds
        private RegistryKey mKey = null;
        private string mSubkey = "";
        private string mName = "";

        private string mValue = null;
        #endregion

        #region Constructors
        public CollectorRegistryInfo(RegistryKey key, string subkey, string name)
            : base()
        {
            this.mKey = key;
            this.mSubkey = subkey;
            this.mName = name;
        }
        #endregion

        #region Methods
        /// <summary>
        ///     Collect information from the registry. The collected information will be stored in the Value
        /// property.
        /// </summary>
        /// <returns>
        ///     The log information, including the LogKey and corresponding value. When the Value cannot be collected, 
        /// the value will be LogValueOnFailure, otherwise it will be LogValueOnSuccess which including a format placeholder
        /// for the property Value.
        /// </returns>
        public override KeyValuePair<string,string> Collect()
        {
            try
            {
                // A missing subkey, a missing value or denied access all land in the catch and
                // yield LogValueOnFailure. Value then keeps its earlier content.
                this.Value = Key.OpenSubKey(Subkey).GetValue(Name).ToString();
            }
            catch
            {
                return new KeyValuePair<string,string>(LogKey, LogValueOnFailure);
            }

            // LogValueOnSuccess is a composite format: "Version: {0}" with Value "2.8.0" gives
            // "Version: 2.8.0". It must be set, because a null format throws here, outside the
            // try.
            return new KeyValuePair<string,string>(LogKey, String.Format(LogValueOnSuccess,Value));
        }
        #endregion

        #region Properties
        public RegistryKey Key
        {
            get { return mKey; }
            set { mKey = value; }
        }

        public string Subkey
        {
            get { return mSubkey; }
            set { mSubkey = value; }
        }

        public string Name
        {
            get { return mName; }
            set { mName = value; }
        }

        public string Value
        {
            get { return mValue; }
            set { mValue = value; }
        }
        #endregion
    }

    /// <summary>
    ///     Collects version information of a specific file
    /// </summary>
    public class CollectorFileInfo : CollectorItemInfo
    {
        #region Fileds
        private string mName = "";
        private string mPath = "";
        private Version mFileVersion = null;
        private string mFileVersionDescription;
        private Dictionary<Version,string> mFileVersionDescriptions = null;
        #endregion

        #region Constructors
        public CollectorFileInfo(string name, string path)
            : base()
        {
            this.mName = name;
            this.mPath = path;

            mFileVersionDescriptions = new Dictionary<Version, string>();
        }
        #endregion

        #region Methods
        /// <summary>
        ///     Collect file version information. The Collected version will be stored in the property FileVersion.
        ///     User can add key-value pairs (Version-Description) to provide some descriptions corresponding to 
        ///     some file versions.
        /// </summary>
        /// <returns>
        ///     The file name as key and, as value, the file version with its description when one is known,
        /// or a message telling that the file was not found.
        /// </returns>
        public override KeyValuePair<string,string> Collect()
        {
            // The key is always the file name and the message always carries the outcome, found or
            // not. The base LogValue properties play no part here.
            string logValueOnSuccess = Name;
            string logValueOnFailure = "";
            try
            {
                // Path.Combine throws on null or invalid characters in Path or Name. The outer
                // catch then reports a plain "File not found".
                string fileFullName = System.IO.Path.Combine(Path, Name);
                try
                {
                    if (File.Exists(fileFullName))
                    {
                        FileVersionInfo fileVersionInfo = FileVersionInfo.GetVersionInfo(fileFullName);
                        // Version parsing throws if FileVersion is null or holds more than dotted
                        // numbers. The inner catch reports that as not found.
                        FileVersion = new Version(fileVersionInfo.FileVersion);
                        // The lookup needs an exact match of all parts: 4.0.9511.0 finds the key
                        // 4.0.9511.0, but 4.0.9511 does not, because unset parts compare as -1.
                        if (FileVersionDescriptions != null && FileVersionDescriptions.ContainsKey(FileVersion))
                        {
                            FileVersionDescription = FileVersionDescriptions[FileVersion];
                        }
                        // A description set by an earlier call on the same instance stays in place
                        // when the current version has no entry.
                        if (String.IsNullOrEmpty(FileVersionDescription))
                        {
                            logValueOnFailure = String.Format("File version: {0}", FileVersion.ToString());
                        }
                        else
                        {
                            logValueOnFailure = String.Format("File version: {0} '{1}'", FileVersion.ToString(), FileVersionDescription);
                        }
                    }
                    else
                    {
                        logValueOnFailure = String.Format("File not found: '{0}'", fileFullName);
                    }
                }
                catch
                {
                    logValueOnFailure = String.Format("File not found: '{0}'", fileFullName);
                }
            }
            catch
            {
                logValueOnFailure = "File not found";
            }

            return new KeyValuePair<string,string>(logValueOnSuccess, logValueOnFailure);
        }
        #endregion

        #region Properties
        public string Name
        {
            get { return mName; }
            set { mName = value; }
        }

        public string Path
        {
            get { return mPath; }
            set { mPath = value; }
        }

        public Version FileVersion
        {
            get { return mFileVersion; }
            set { mFileVersion = value; }
        }

        public string FileVersionDescription
        {
            get { return mFileVersionDescription; }
            set { mFileVersionDescription = value; }
        }

        /// <summary>
        ///     Key-value pairs (Version-Description). The key specifies the version of the file, the correspoding
        /// value describes some specific information of the version.
        /// </summary>
        public Dictionary<Version,string> FileVersionDescriptions
        {
            // There is no setter. Entries go into the dictionary created by the constructor, and
            // adding a version twice throws ArgumentException.
            get { return mFileVersionDescriptions; }
        }
        #endregion

    }
}

/*
 * Holds the shared state of one installable data model file: where it comes from and where it is
 * installed, plus its version, size, checksum, supplier, language, model numbers and install
 * flags. Subclasses supply the file type, Install, Clone and the XML read and write logic, while
 * this base keeps plain field-backed properties and resolves the user models folder. ChangeDate
 * acts on the file named by InstallPath, so it only works once InstallPath points at an existing
 * file.
 */
using System;
using System.Xml;
using System.IO;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Diagnostics;
using Melrovex.Common;

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Abstract
{
    /// <summary>
    /// Data model file.
    /// </summary>    
    [Serializable]
	[XmlRoot(@"File")]
	[DebuggerDisplay("Size = {mSize}, IsInstall = {mIsInstall}, Type = {mParent.Name}, Version = {mVersion}, SupplierName = {mSupplierName}")]
    public abstract class AbstractModelFile : IModelFile
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mVersion = "*";
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mFileSource;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mInstallPath;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mMD5;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mSupplierName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mLanguage;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool mSelected;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool mIsInstall;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private long mSize;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private IType mParent;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private NotRepeatingList<string> mModelNumbers;        
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime mModificationDate;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DataModelStateEnum mDataModelState;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mCannotInstallMessage = string.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool mNonReplaceable;
        /// <summary>
        /// Installation is allowed by default until a caller clears this flag.
        /// </summary>
        private bool mAllowInstall = true;
        /// <summary>
        /// Kept apart from mModificationDate; in this class only ChangeDate reads it, to stamp the
        /// installed file's times.
        /// </summary>
        private DateTime lastModified;
        private bool mShared;

        /// <summary>
        /// Constructor.
        /// </summary>
        public AbstractModelFile()
        {
            // Created here so a freshly built object always has a list to add model numbers to;
            // subclasses may replace it through the protected setter.
            ModelNumbers = new NotRepeatingList<string>();
        }

        /// <summary>
        /// Virtual member. Install file.
        /// </summary>
        public abstract void Install();

        /// <summary>
        /// File type.
        /// </summary>
        public abstract string FileType { get; }

        /// <summary>
        /// File soruce.
        /// </summary>
        public string FileSource
        {
            get { return mFileSource; }
            set { mFileSource = value; }
        }

        /// <summary>
        /// File version.
        /// </summary>
        public string Version
        {
            get { return this.mVersion; }
            set { this.mVersion = value; }
        }

        /// <summary>
        /// File instalation path.
        /// </summary>
        public string InstallPath
        {
            get { return mInstallPath; }
            set { mInstallPath = value; }
        }

        /// <summary>
        /// MD5 sum of file.
        /// </summary>
        public string MD5
        {
            get { return mMD5; }
            set { mMD5 = value; }
        }

        /// <summary>
        /// Supplier name.
        /// </summary>
        public string SupplierName
        {
            get
            {
                // A null or empty supplier reads back as "Legacy", so this getter never returns
                // null or empty, and null checks on it always pass.
                if (string.IsNullOrEmpty(mSupplierName))
                    return @"Legacy";

                return mSupplierName;
            }
            set { mSupplierName = value; }
        }

        /// <summary>
        /// Data model type.
        /// </summary>
        [XmlIgnore]
        public IType Parent
        {
            get { return mParent; }
            set { mParent = value; }
        }

        /// <summary>
        /// Is selected.
        /// </summary>
        [XmlIgnore]
        public bool Selected
        {
            get { return mSelected; }
            set { mSelected = value; }
        }

        /// <summary>
        /// Is installed.
        /// </summary>
        [XmlIgnore]
        public bool IsInstall
        {
            get { return mIsInstall; }
            set { mIsInstall = value; }
        }

        /// <summary>
        /// Gets or sets file language.
        /// </summary>
        [XmlElement(ElementName = "Lang")]
        public string Language
        {
            get
            {
                return mLanguage;
            }
            set
            {
                mLanguage = value;
            }
        }

        /// <summary>
        /// Gets or sets file size.
        /// </summary>
        [XmlElement(ElementName = "Size")]
        public long Size
        {
            get
            {
                return mSize;
            }
            set
            {
                mSize = value;
            }
        }

        /// <summary>
        /// Set file modification date.
        /// </summary>
        [XmlElement(ElementName = "ModificationDate")]
        public DateTime ModificationDate
        {
            get
            {
                return mModificationDate;
            }
            set
            {
                mModificationDate = value;
            }
        }

        /// <summary>
        /// Gets or sets model state.
        /// </summary>
        public DataModelStateEnum DataModelState
        {
            get
            {
                return mDataModelState;
            }
            set
            {
                mDataModelState = value;
            }
        }

        /// <summary>
        /// Read file details.
        /// </summary>
        public virtual void ReadDetails(string rootPath)
        {
        }

        /// <summary>
        /// Model numbers.
        /// </summary>
        public NotRepeatingList<string> ModelNumbers
        {
            get
            {
                return mModelNumbers;
            }

            // Only subclasses can swap the whole list, which they do when loading model numbers
            // from XML or from a file header.
            protected set
            {
                mModelNumbers = value;
            }
        }

        #region IXmlSerializable Members

        public abstract void ReadXml(XmlReader reader);

        public abstract void WriteXml(XmlWriter writer);

        /// <summary>
        /// Cannot install message.
        /// </summary>
        public string CannotInstallMessage
        {
            get
            {
                return mCannotInstallMessage;
            }
            set
            {
                mCannotInstallMessage = value;
            }
        }

        /// <summary>
        /// Is not replaceable.
        /// </summary>
        public bool IsNonReplaceable
        {
            get
            {
                return mNonReplaceable;
            }
            set
            {
                mNonReplaceable = value;
            } 
        }

        /// <summary>
        /// Not implemented.
        /// </summary>
        public XmlSchema GetSchema()
        {
            // No schema is provided, so null is returned.
            return null;
        }

        /// <summary>
        /// User data model path.
        /// </summary>
        protected string DestinationPath
        {
            get
            {
                // Resolved on every access rather than cached, so it reflects the current
                // environment setting each time.
                return Melrovex.Common.Environment.GetFolderPath(MelrovexFolder.Models);
            } 
        }

        /// <summary>
        /// Last modification date.
        /// </summary>
        public DateTime LastModified
        {
            get { return lastModified; }
            set { lastModified = value; }
        }

        public void ChangeDate()
        {
            // Copies the date and time fields down to milliseconds into a value tagged Local, with
            // no time zone conversion: a Utc value of 10:15:30.250 becomes 10:15:30.250 local
            // time, and ticks below one millisecond are dropped.
            DateTime modified = new DateTime(lastModified.Year, lastModified.Month, lastModified.Day,
                lastModified.Hour, lastModified.Minute, lastModified.Second, lastModified.Millisecond, DateTimeKind.Local);
            // All three file times get the same value; the File calls throw if mInstallPath is
            // null, empty or names a missing file.
            System.IO.File.SetCreationTime(this.mInstallPath, modified);
            System.IO.File.SetLastAccessTime(this.mInstallPath, modified);
            System.IO.File.SetLastWriteTime(this.mInstallPath, modified);
        }


        /// <summary>
        /// Shared.
        /// </summary>
        public bool Shared
        {
            get
            {
                return mShared;
            }
            set
            {
                mShared = value;
            }
        }

        /// <summary>
        /// Allow install.
        /// </summary>
        public bool AllowInstall
        {
            get
            {
                return mAllowInstall;
            }
            set
            {
                mAllowInstall = value;
            }
        }

        public abstract IModelFile Clone();
        #endregion
    }
}

using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library
{
    /// <summary>
    /// AbstractFileProxy provides a base class to make easier the usage of the Proxies for DataFile.
    /// Its main goal is to help defining what is the behavior of specializations of
    /// the AbstractDataPreview according the data we want to handle (upload, download, edit, compare)
    /// It is similar to the notion of Filter we have in Netbeans
    /// </summary>
    public abstract class AbstractFileProxy : GenericElementProxy<DataFile>, IFileProxy
    {
        #region Properties
        /// <summary>
        /// A new proxy starts as neither supported nor validated; some later step has to set both
        /// flags explicitly.
        /// </summary>
        protected AbstractFileProxy(DataFile element)
            : base(element)
        {
            IsSupported = false;
            IsValidated = false;
        }

        /// <summary>
        /// Files allow names up to 255 characters, instead of the 50 that GenericElementProxy uses
        /// for other elements.
        /// </summary>
        public override int MaxNameLength
        {
            get
            {
                return 255;
            }
        }

        /// <summary>
        /// AbstractFileProxy CAN NOT BE PASTED.
        /// EXTENDED FILE PROXIES CAN BE PASTED.
        /// </summary>
        public override bool CanPaste
        {
            // This base class always refuses paste; subclasses decide for themselves by overriding
            // CanPaste.
            get
            {
                return false;
            }
        }

        /// <summary>
        /// If true The file is not added to the project tree. It is used from DataFileDraggableItem and DirectoryExplorer.
        /// </summary>
        [Browsable(false)]
        public bool FileIsTemporary { get; set; }

        /// <summary>
        /// The typename with title case e.g. File, for GUI propertygrid.
        /// </summary>
        public override string TypeName
        {
            get
            {
                return LanguageResources.GetString("File");
            }
        }

        [Browsable(false)]
        public virtual int ProtocolType
        {
            get
            {
                // Returns -1 when there is no data, the same value DummyFileProxy uses for an
                // unknown protocol.
                return TypedData != null ? TypedData.ProtocolType : -1;
            }
        }

        [Browsable(false)]
        public bool FileExistOnDisk
        {
            get
            {
                // A null or empty Path gives false straight away, so File.Exists is never asked
                // about an empty path.
                if (string.IsNullOrEmpty(Path))
                {
                    return false;
                }
                // 'File.Exists' doesn't throw
                return System.IO.File.Exists(Path);
            }
        }

        [Browsable(false)]
        public bool FileIsReadOnly
        {
            get
            {
                // FileExistOnDisk is tested first so GetAttributes is only called on a file that
                // existed a moment ago.
                return FileExistOnDisk && (System.IO.File.GetAttributes(Path) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly;
            }
        }

        [Browsable(false)]
        public bool FileIsHidden
        {
            get
            {
                return FileExistOnDisk && (System.IO.File.GetAttributes(Path) & FileAttributes.Hidden) == FileAttributes.Hidden;
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("ExistOnDisk")]
        [GlobalizedDescription("ExistOnDisk")]
        public virtual string InfoFileExistOnDisk
        {
            get
            {
                return LanguageResources.GetString(FileExistOnDisk ? "Yes" : "No");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("FileIsReadOnly")]
        [GlobalizedDescription("FileIsReadOnly")]
        public virtual string InfoFileIsReadOnly
        {
            get
            {
                return LanguageResources.GetString(FileIsReadOnly ? "Yes" : "No");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("FileIsHidden")]
        [GlobalizedDescription("FileIsHidden")]
        public virtual string InfoFileIsHidden
        {
            get
            {
                return LanguageResources.GetString(FileIsHidden ? "Yes" : "No");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("DeviceType")]
        [GlobalizedDescription("DeviceType")]
        public virtual string DeviceTypeName
        {
            get
            {
                if (TypedData != null)
                {
                    // Only the nearest DataDevice ancestor is used; a file with no device above it
                    // shows Unknown.
                    var dataDevice = TypedData.GetFirstParentByType<DataDevice>();
                    if (dataDevice != null)
                    {
                        return dataDevice.Type;
                    }
                }
                return LanguageResources.GetString("Unknown");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("DeviceModel")]
        [GlobalizedDescription("DeviceModel")]
        public virtual string DeviceModelName
        {
            get
            {
                if (TypedData != null)
                {
                    var dataDevice = TypedData.GetFirstParentByType<DataDevice>();
                    if (dataDevice != null)
                    {
                        //Device model is implicit if type is already included
                        if (dataDevice.Model.Contains(dataDevice.Type))
                        {
                            return dataDevice.Model;
                        }
                        return string.Format("{0}-{1}", dataDevice.Type, dataDevice.Model);
                    }
                }
                return LanguageResources.GetString("Unknown");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("Size")]
        [GlobalizedDescription("Size")]
        public virtual string InfoFileSize
        {
            get
            {
                if (FileExistOnDisk)
                    {
                        var info = new FileInfo(Path);
                        // The invariant culture and the D format give a plain integer with no
                        // digit grouping, for example 1048576 B.
                        return string.Format(CultureInfo.InvariantCulture, "{0:D} B", info.Length);
                    }
                return LanguageResources.GetString("Unknown");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("CreationDate")]
        [GlobalizedDescription("CreationDate")]
        public virtual string InfoFileCreationTimeOnDisk
        {
            get
            {
                // The existence check goes to File.Exists directly and not through
                // FileExistOnDisk, so a null or empty path goes straight to File.Exists.
                if (System.IO.File.Exists(Path))
                {
                    return System.IO.File.GetCreationTime(Path).ToString();
                }
                return LanguageResources.GetString("Unknown");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("LastWriteDate")]
        [GlobalizedDescription("LastWriteDate")]
        public virtual string InfoFileLastWriteTimeOnDisk
        {
            get
            {
                if (System.IO.File.Exists(Path))
                {
                    return System.IO.File.GetLastWriteTime(Path).ToString();
                }
                return LanguageResources.GetString("Unknown");
            }
        }

        [Browsable(false)]
        public virtual string InfoFileIsSupported
        {
            get
            {
                return LanguageResources.GetString(IsSupported ? "Yes" : "No");
            }
        }

        /// <summary>
        /// Identify if the file is supported (file not supported or containing error).
        /// </summary>
        [Browsable(false)]
        public bool IsSupported { get; set; }
        /// <summary>
        /// This bool is used for file validation, we need to know if we already validate the file or not. When we compare 2 files we can then be surprise a file is supported but in reality it is never validate by the application and we validate is for the first time now !
        /// </summary>
        [Browsable(false)]
        public bool IsValidated { get; set; }

        [Browsable(false)]
        public string[] Filter
        {
            get
            {
                if (Data == null) return null;
                // A file whose parent is not a DataFileFolder has no filter, and the result is
                // null.
                var parent = Data.GetFirstParentByType<DataFileFolder>();  //null HMI file
                // The folder filter is a semicolon-separated list, so "*.a;*.b" becomes two
                // entries; a null or empty filter gives null, not an empty array.
                return (parent != null && !string.IsNullOrEmpty(parent.Filter)) ? parent.Filter.Split(";".ToCharArray()) : null;
            }
        }

        public override bool CanEditName
        {
            get
            {
                if (Data == null)
                {
                    return base.CanEditName;
                }

                var thisDataFile = Data as DataFile;
                if (thisDataFile == null)
                {
                    return base.CanEditName;
                }

                // Files of type PACiS6Archive can never be renamed; all other files follow the
                // base rule.
                if (thisDataFile.DataFileType == DataFileType.PACiS6Archive)
                {
                    return false;
                }

                return base.CanEditName;
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("PropertiesMD5Checksum")]
        [GlobalizedDescription("PropertiesMD5Checksum")]
        public virtual string InfoFileMD5Checksum
        {
            get
            {
                // The checksum reads the whole file every time this property is read, which costs
                // time on large files.
                if (FileExistOnDisk)
                {
                    using (MD5 md5 = MD5.Create())
                    {
                        using (FileStream stream = System.IO.File.OpenRead(Path))
                        {
                            byte[] hash = md5.ComputeHash(stream);
                            StringBuilder builder = new StringBuilder(hash.Length * 2);
                            for (int i = 0; i < hash.Length; i++)
                                builder.Append(hash[i].ToString("X2"));
                            return builder.ToString();
                        }
                    }
                }
                return LanguageResources.GetString("Unknown");
            }
        }
        #endregion
    }
}

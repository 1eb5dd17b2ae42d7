/*
 * Presents a DataStorage in the property grid: its file name, load state, minimum application
 * version and security flag, plus whether its path exists on disk and when it was created. Details
 * that need the storage loaded show "Unknown" until IsLoaded is true. Pasting is likewise allowed
 * only while loaded. Copying is disabled, and the name stays editable under the base trimming and
 * 50-character limit.
 */
using System.ComponentModel;
using System.IO;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;

namespace Studio.Data.Library
{
    public class StorageProxy : GenericElementProxy<DataStorage>
    {
        #region Properties

        /// <summary>
        /// The constructor is internal, so instances come from code in this assembly such as
        /// StorageProxyFactory.
        /// </summary>
        internal StorageProxy(DataStorage element)
            : base(element)
        {
        }

        /// <summary>
        /// ReadOnly(false) marks Name editable in the grid. Get and set defer to the base, so
        /// trimming and the length cap still apply.
        /// </summary>
        [ReadOnly(false)]
        public override string Name
        {
            get
            {
                return base.Name;
            }
            set
            {
                base.Name = value;
            }
        }

        public override bool CanEditName
        {
            get
            {
                return true;
            }
        }

        public override bool CanCopy
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Paste depends only on the loaded state, replacing the access check the base uses.
        /// </summary>
        public override bool CanPaste
        {
            get
            {
                return Loaded;
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("SystemName")]
        [GlobalizedDescription("SystemName")]
        public string DatabaseName
        {
            get
            {
                // Keeps only the last segment of the storage path, e.g. D:\db\plant.db gives
                // plant.db. A null path gives null.
                return System.IO.Path.GetFileName(TypedData.Path);
            }
        }

        [Browsable(false)]
        public bool Loaded
        {
            get
            {
                return TypedData.IsLoaded;
            }
        }
        

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("Loaded")]
        [GlobalizedDescription("Loaded")]
        public string IsStorageLoadedLoaded
        {
            get
            {
                return LanguageResources.GetString(TypedData.IsLoaded ? "Yes" : "No");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("DatabaseVersion")]
        [GlobalizedDescription("DatabaseVersion")]
        public string MinimumVersion
        {
            get
            {
                // MinAppVersion is read only once the storage is loaded; before that the localized
                // "Unknown" is shown.
                return TypedData.IsLoaded
                           ? TypedData.MinAppVersion
                           : LanguageResources.GetString("Unknown");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("SecurityEnabled")]
        [GlobalizedDescription("SecurityEnabled")]
        public string AccessControlEnabled
        {
            get
            {
                return TypedData.IsLoaded
                           ? LanguageResources.GetString(TypedData.SecurityEnabled ? "Yes" : "No")
                           : LanguageResources.GetString("Unknown");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("ExistOnDisk")]
        [GlobalizedDescription("ExistOnDisk")]
        public virtual string FileExistOnDiskString
        {
            get
            {
                return LanguageResources.GetString(FileExistOnDisk ? "Yes" : "No");
            }
        }

        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("CreationDate")]
        [GlobalizedDescription("CreationDate")]
        public string CreationDateTime
        {
            get
            {
                // File.Exists returns false for a null or empty path, so a missing file falls
                // through to "Unknown" instead of throwing.
                if (System.IO.File.Exists(TypedData.Path))
                {
                    return System.IO.File.GetCreationTime(TypedData.Path).ToString();
                }
                else
                {
                    return LanguageResources.GetString("Unknown");
                }
            }
        }

        [Browsable(false)]
        public bool FileExistOnDisk
        {
            get
            {
                // An empty path short-circuits to false here. FileExistOnDiskString turns the
                // result into Yes or No.
                if (string.IsNullOrEmpty(TypedData.Path))
                {
                    return false;
                }
                return System.IO.File.Exists(TypedData.Path); // 'File.Exists' can't throw
            }
        }

        public override string TypeName 
        {
            get
            {
                return LanguageResources.GetString("System");
            }
        }

        #endregion
    }
}

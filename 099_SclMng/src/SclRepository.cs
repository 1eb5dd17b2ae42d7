/*
 * Scans a folder tree for SCL files and catalogues each one under a name derived from its header
 * and IED attributes. SCD files are keyed by header id, version and revision; ICD files by IED
 * type and configVersion; IID/CID files by that plus ":" and the IED name. The catalogue is a
 * static dictionary, so every SclRepository shares it and each Create empties it. A key already
 * taken gets a "#N" suffix, but lookups by name go through the value's unsuffixed Name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.IO;

using SclMng.Core;

namespace SclMng
{
    /// <summary>
    /// Name is the key derived in the constructor; subclasses overwrite it. The header version is
    /// part of the key but has no public property.
    /// </summary>
    public class SclFileInfo
    {
        public FileInfo SclInfo { get { return this.fileInfo_; } }
        public SclDef.SCL_ENTITY fileType { get { return this.fileType_; } }
        public SclSchemaVersion SchemaVersion { get { return this.schemaVersion_; } }
        public string Header_id { get { return this.Header_id_; } }
        public string Header_revision { get { return this.Header_revision_; } }
        public string Name { get { return this.Key_; } }

        protected string Key_;
        private FileInfo fileInfo_;
        private SclDef.SCL_ENTITY fileType_;
        private SclSchemaVersion schemaVersion_;
        private string Header_id_;
        private string Header_version_;
        private string Header_revision_;

        public SclFileInfo(FileInfo fileInfo, SclSchemaVersion schemaVersion, SclDef.SCL_ENTITY fileType, string header_id, string header_version, string header_revision)
        {
            this.fileInfo_ = fileInfo;
            this.fileType_ = fileType;
            this.Header_id_ = header_id;
            this.Header_version_ = header_version;
            this.Header_revision_ = header_revision;
            this.schemaVersion_ = schemaVersion;

            // For example, id "S1", version "2" and revision "A" give "S1:2:A"; a null part
            // becomes an empty piece, as in "S1::A".
            this.Key_ = header_id + ":" + header_version + ":" + header_revision;
        }
    }

    /// <summary>
    /// The key ignores the manufacturer and header fields. A null type or configVersion becomes "?"
    /// before the key is formed.
    /// </summary>
    public class SclIcdInfo : SclFileInfo
    {
        public string IED_manufacturer { get { return this.IED_manufacturer_; } }
        public string IED_type { get { return this.IED_type_; } }
        public string IED_configVersion { get { return this.IED_configVersion_; } }

        private string IED_manufacturer_;
        private string IED_type_;
        private string IED_configVersion_;

        public SclIcdInfo(FileInfo fileInfo, SclSchemaVersion schemaVersion, SclDef.SCL_ENTITY fileType, string ied_manufacturer, string ied_type, string ied_configuration, string header_id, string header_version, string header_revision)
            : base(fileInfo, schemaVersion, fileType, header_id, header_version, header_revision)
        {
            this.IED_manufacturer_ = ied_manufacturer;
            this.IED_type_ = (ied_type != null ? ied_type : "?");
            this.IED_configVersion_ = (ied_configuration != null ? ied_configuration : "?");
            
            // Avoids repeating the type: type "X" with configVersion "X-1" gives "X-1", while
            // configVersion "1.0" gives "X1.0".
            if (this.IED_configVersion_.StartsWith(this.IED_type_))
            {
                Key_ = this.IED_configVersion_;
            }
            else
            {
                Key_ = this.IED_type_ + this.IED_configVersion_;
            }
        }
    }
    public class SclIidInfo : SclIcdInfo
    {
        public string IED_name { get { return this.IED_name_; } }
        private string IED_name_;

        public SclIidInfo(FileInfo fileInfo, SclSchemaVersion schemaVersion, SclDef.SCL_ENTITY fileType, string ied_name, string ied_manufacturer, string ied_type, string ied_configuration, string header_id, string header_version, string header_revision)
            : base(fileInfo, schemaVersion, fileType, ied_manufacturer, ied_type, ied_configuration, header_id, header_version, header_revision)
        {
            this.IED_name_ = ied_name;

            // Uses the properties already set by the base constructor, so "?" fallbacks apply.
            // Type "X", configVersion "1.0" and name "P1" give "X1.0:P1", replacing the base key.
            if (this.IED_configVersion.StartsWith(this.IED_type))
            {
                Key_ = this.IED_configVersion + ":" + this.IED_name_;
            }
            else
            {
                Key_ = this.IED_type + this.IED_configVersion + ":" + this.IED_name_;
            }
        }
    }

    public class SclRepository
    {
        // Fonctions for repository creation
        public enum Mode
        {
            READ,
            WRITE
        };

        ///< Container for SCL Information
        private static Dictionary<string, SclFileInfo> SclFileInfoD;

        /// <summary>
        /// Replaces the static dictionary, so creating one repository discards what every other
        /// instance had catalogued.
        /// </summary>
        private SclRepository() { SclFileInfoD = new Dictionary<string, SclFileInfo>(); }

        /// <summary>
        /// The "*.??d" pattern picks up files such as .scd, .icd, .iid and .cid in all subfolders.
        /// Files that BuildSclRoot returns null for are skipped. The checks run SCD first, then
        /// ICD, then IID/CID, so a file is catalogued under at most one kind.
        /// </summary>
        public void Add(DirectoryInfo sclDirectoryInfo)
        {
            foreach (string file_name in Directory.GetFiles(sclDirectoryInfo.FullName, "*.??d", SearchOption.AllDirectories))
            {
                FileInfo fi = new System.IO.FileInfo(file_name);
                SclRoot sclRoot = SclRoot.BuildSclRoot(fi);

                if (sclRoot != null)
                {
                    Header header = sclRoot.GetSCL().GetHeader();

                    SclSchemaVersion schemaVersion = sclRoot.GetSchemaVersion();
                    SclDef.SCL_ENTITY sclFileType = sclRoot.GetSclFileType();

                    if (sclRoot.IsScd())
                    {
                        AddSclFileInfo (new SclFileInfo(fi, schemaVersion, sclFileType, header.SclAid, header.SclAversion, header.SclArevision));
                    }
                    else if (sclRoot.GetIcd() is IED ied_icd)
                    { 
                        SclIcdInfo sclFileInfo = new SclIcdInfo(fi, schemaVersion, sclFileType, ied_icd.SclAmanufacturer, ied_icd.SclAtype, ied_icd.SclAconfigVersion, header.SclAid, header.SclAversion, header.SclArevision);
                        // Only ICD from different sources are added. Duplicates are rejected
                        if (!SclFileInfoD.ContainsKey(sclFileInfo.Name))
                        {
                            AddSclFileInfo (sclFileInfo);
                        }
                    }
                    else if (sclRoot.GetIidOrCid() is IED ied_iidOrCid)
                    { 
                        // the idd or cid can overwrite the ICD as ICD is only a reference
                        AddSclFileInfo (new SclIidInfo(fi, schemaVersion, sclFileType, ied_iidOrCid.SclAname, ied_iidOrCid.SclAmanufacturer, ied_iidOrCid.SclAtype, ied_iidOrCid.SclAconfigVersion, header.SclAid, header.SclAversion, header.SclArevision));
                    }
                }
            }
        }
        /// <summary>
        /// Tries the plain key, then "key#1" through "key#99". If all are taken the file is not
        /// added and nothing reports it. For example, with "X1.0" and "X1.0#1" present, the file is
        /// stored as "X1.0#2".
        /// </summary>
        private static void AddSclFileInfo(SclFileInfo scfFileInfo)
        {
            int max_iteration = 100;

            // If duplicate exists, we add an iterator #N to the filename
            if (!SclFileInfoD.ContainsKey(scfFileInfo.Name)) // No duplicate : add the file in repository
            {
                SclFileInfoD.Add(scfFileInfo.Name, scfFileInfo);
            }
            else
            {
                for (int i = 1; i < max_iteration; i++) // For security, we limit the number of duplicate to 100 max by ICD name
                {
                    string iterator = string.Format("{0}#{1}", scfFileInfo.Name, i);
                    if (!SclFileInfoD.ContainsKey(iterator)) // No duplicate : add the file in repository
                    {
                        SclFileInfoD.Add(iterator, scfFileInfo);
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// The only way to obtain a repository; calling it again clears the shared catalogue.
        /// </summary>
        public static SclRepository Create()
        {
            return new SclRepository();
        }

        // Functions for repository browsing and reading
        public List<string> GetSclNameList()
        {
            // Returns each value's Name, not the dictionary key, so suffixed duplicates appear
            // under the same repeated name.
            List<string> l = new List<string>();

            foreach (KeyValuePair<string, SclFileInfo> entry in SclFileInfoD)
            {
                l.Add(entry.Value.Name);
            }

            return l;
        }

        public List<string> GetSclNameList(SclDef.SCL_ENTITY sclType)
        {
            List<string> l = new List<string>();

            foreach (KeyValuePair<string, SclFileInfo> entry in SclFileInfoD)
            {
                if (entry.Value.fileType == sclType)
                {
                    l.Add(entry.Value.Name);
                }
            }

            return l;
        }

        /// <summary>
        /// Returns null for a null name or a key not present. Keys include any "#N" suffix, so a
        /// plain name reaches only the first file stored under it.
        /// </summary>
        public SclFileInfo GetSclFileInfo(string sclName)
        {
            SclFileInfo sclFileInfo = null;

            if (SclFileInfoD != null)
            {
                if (sclName != null)
                {
                    SclFileInfoD.TryGetValue(sclName, out sclFileInfo);
                }
            }

            return sclFileInfo;
        }

        /// <summary>
        /// Converts the type text with GeSclType and returns an empty list when the result is
        /// INVALID. Because entries are collected by key, suffixed duplicates are included here.
        /// </summary>
        public List<SclFileInfo> GetSclInfoList(string type)
        {
            List<SclFileInfo> l = new List<SclFileInfo>();

            SclDef.SCL_ENTITY scl_type = SclRoot.GeSclType(type);
            
            List<string> names = SclFileInfoD.Where(e => e.Value.fileType == scl_type).Select(e => e.Key).ToList();

            if (scl_type != SclDef.SCL_ENTITY.INVALID)
            {
                foreach (string name in names)
                {
                    SclFileInfo sclFileInfo = this.GetSclFileInfo(name);
                    // Looking up by key returns the catalogued entry; the type is checked again.
                    if (sclFileInfo.fileType == scl_type)
                    {
                        l.Add(sclFileInfo);
                    }
                }
            }

            return l;
        }

    }  

    public delegate void ProgressChangedEventHandler(ProgressChangedEventArgs e);

    public delegate void TransformationEngineCreateCompletedEventHandler(object sender, TransformationEngineCreateCompletedEventArgs e);
}

/*
 * Turns numeric file-folder type ids into localized display names and repository tag strings, maps
 * tag strings back to FileFolderEnum values, and regroups a repository file listing so that
 * related files sit under the file they belong to. TransformListToMatchRelatedFiles walks the
 * listing and, for each file not yet claimed, asks FindRelatedFiles for files with the same base
 * name whose extension the files manager lists as a related type for that protocol and which carry
 * the ES_REL tag. Those files are attached to the file's RelatedFiles list and kept out of the
 * top-level result. SafeRepositoryFile holds the shared identity and tags, and the download and
 * upload subclasses add transfer metadata.
 */
using Studio.Logger;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using Studio.Data.Facade.FilesManagement;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.SafeRepository
{
    public static class SafeRepositoryTools
    {
        /// <summary>
        /// Ids outside the listed set (0, 11–13, 15–20, anything above 21) return an empty string
        /// rather than throwing.
        /// </summary>
        public static string GetFileTypeTranslation(int fileFolderTypeId)
        {
            switch (fileFolderTypeId)
            {
                case 1: return Melrovex.Globalization.LanguageResources.GetString("Settings");
                case 2: return Melrovex.Globalization.LanguageResources.GetString("DisturbanceRecords");
                case 3: return Melrovex.Globalization.LanguageResources.GetString("Events");
                case 4: return Melrovex.Globalization.LanguageResources.GetString("PSL");
                case 5: return Melrovex.Globalization.LanguageResources.GetString("MenuText");
                case 6: return Melrovex.Globalization.LanguageResources.GetString("DNP3");
                case 7: return Melrovex.Globalization.LanguageResources.GetString("BTC");
                case 8: return Melrovex.Globalization.LanguageResources.GetString("LogFile");
                case 10: return Melrovex.Globalization.LanguageResources.GetString("Readout");
                case 9: return Melrovex.Globalization.LanguageResources.GetString("IEC61850Files");
                case 14: return Melrovex.Globalization.LanguageResources.GetString("IEC61850Ed2Files");
                case 21: return Melrovex.Globalization.LanguageResources.GetString("UserDataFolder");
                default: return string.Empty;
            }
        }

        /// <summary>
        /// Covers the same ids as GetFileTypeTranslation, so a new id must be added to both
        /// switches; the result is the enum member name, so 9 gives "ES_IEC61850ED1", and an
        /// unlisted id gives an empty string.
        /// </summary>
        public static string FileFolderEnumToSafeRepositoryTag(int fileFolderTypeId)
        {
            switch (fileFolderTypeId)
            {
                case 1: return SafeRepositoryTags.ES_SET.ToString();
                case 2: return SafeRepositoryTags.ES_DR.ToString();
                case 3: return SafeRepositoryTags.ES_EVE.ToString();
                case 4: return SafeRepositoryTags.ES_PSL.ToString();
                case 5: return SafeRepositoryTags.ES_MENU.ToString();
                case 6: return SafeRepositoryTags.ES_DNP.ToString();
                case 7: return SafeRepositoryTags.ES_BTC.ToString();
                case 8: return SafeRepositoryTags.ES_LOG.ToString();
                case 10: return SafeRepositoryTags.ES_READOUT.ToString();
                case 9: return SafeRepositoryTags.ES_IEC61850ED1.ToString();
                case 14: return SafeRepositoryTags.ES_IEC61850ED2.ToString();
                case 21: return SafeRepositoryTags.ES_UDF.ToString();
                default: return string.Empty;
            }
        }

        /// <summary>
        /// The tag is upper-cased before parsing, so "es_dr" still maps to Disturbances. A null tag
        /// or text that is not a SafeRepositoryTags name throws inside the try, is logged, and
        /// yields Unknown. A valid tag missing from the switch, such as ES_REL, also yields Unknown
        /// but is not logged.
        /// </summary>
        public static FileFolderEnum SafeRepositoryTagToFileFolderEnum(string tag)
        {
            try
            {
                switch ((SafeRepositoryTags)Enum.Parse(typeof(SafeRepositoryTags), tag.ToUpper()))
                {
                    case SafeRepositoryTags.ES_SET: return FileFolderEnum.Settings;
                    case SafeRepositoryTags.ES_DR: return FileFolderEnum.Disturbances;
                    case SafeRepositoryTags.ES_EVE: return FileFolderEnum.Events;
                    case SafeRepositoryTags.ES_PSL: return FileFolderEnum.PSL;
                    case SafeRepositoryTags.ES_MENU: return FileFolderEnum.MenuText;
                    case SafeRepositoryTags.ES_DNP: return FileFolderEnum.DNP3;
                    case SafeRepositoryTags.ES_BTC: return FileFolderEnum.BTC;
                    case SafeRepositoryTags.ES_LOG: return FileFolderEnum.LogFiles;
                    case SafeRepositoryTags.ES_READOUT: return FileFolderEnum.ReadOut;
                    case SafeRepositoryTags.ES_IEC61850ED1: return FileFolderEnum.IEC61850;
                    case SafeRepositoryTags.ES_IEC61850ED2: return FileFolderEnum.IEC61850Ed2;
                    case SafeRepositoryTags.ES_UDF: return FileFolderEnum.UserDataFolder;
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
            return FileFolderEnum.Unknown;
        }

        /// <summary>
        /// A null listing gives null, not an empty list. The input objects are changed in place
        /// through AddRelatedFile, so running this twice over the same objects attaches each
        /// related file twice. The files sequence is enumerated again by FindRelatedFiles for every
        /// item it visits.
        /// </summary>
        public static IEnumerable<SafeRepositoryFile> TransformListToMatchRelatedFiles(IEnumerable<SafeRepositoryFile> files, int protocol, IFilesManager filesManager)
        {
            if (files == null) return null;

            List<SafeRepositoryFile> filesList = new List<SafeRepositoryFile>();
            List<SafeRepositoryFile> relatedFilesList = new List<SafeRepositoryFile>();

            foreach (SafeRepositoryFile file in files)
            {
                // A file already claimed as related by an earlier file is skipped, so it never
                // becomes a top-level entry. Contains uses the class's default equality, which is
                // reference identity.
                if (!relatedFilesList.Contains(file))
                {
                    IEnumerable<SafeRepositoryFile> relatedFiles = FindRelatedFiles(file, files, protocol, filesManager);

                    foreach (SafeRepositoryFile relatedFile in relatedFiles)
                    {
                        file.AddRelatedFile(relatedFile);
                        relatedFilesList.Add(relatedFile);

                        // Handles a related file that came earlier in the listing than its owner.
                        // With [a.dat, a.cfg], where a.dat is related to a.cfg, a.dat is first
                        // added at top level and is then removed here when a.cfg claims it.
                        if (filesList.Contains(relatedFile))
                            filesList.Remove(relatedFile);

                    }
                    filesList.Add(file);
                }
            }
            return filesList;
        }

        /// <summary>
        /// Returns an empty list when the file's extension, such as ".cfg", is not registered for
        /// the protocol, or when no candidate both matches and carries the ES_REL tag.
        /// </summary>
        private static IEnumerable<SafeRepositoryFile> FindRelatedFiles(SafeRepositoryFile file, IEnumerable<SafeRepositoryFile> filesList, int protocolType,
            IFilesManager filesManager)
        {
            List<SafeRepositoryFile> result = new List<SafeRepositoryFile>();
            string filename = Path.GetFileName(file.Name);
            string extension = Path.GetExtension(filename);

            if (filesManager.Types.Contains(extension, protocolType))
            {
                foreach (RelatedFileType rftpe in filesManager.Types.GetFileType(extension, protocolType).RelatedTypes)
                {
                    // A failure on one related type, such as a listing entry with null Tags or
                    // Name, is swallowed so the remaining related types are still checked.
                    try
                    {
                        FileType rfType = rftpe.RelatedType;
                        // Builds the expected sibling name from the bare file name. For example,
                        // "relay.cfg" with related extension ".dat" gives "relay.dat", which is
                        // then compared with each listing Name, ignoring case.
                        string relatedFilePattern = Path.ChangeExtension(filename, rfType.Extension);
                        var relatedFile = filesList.FirstOrDefault(s => s.Name.Equals(relatedFilePattern, StringComparison.InvariantCultureIgnoreCase));
                        if (relatedFile != null)
                        {
                            // A name match alone is not enough; the candidate must also be tagged
                            // ES_REL, compared without regard to case.
                            if (relatedFile.Tags.Contains(SafeRepositoryTags.ES_REL.ToString(), StringComparer.InvariantCultureIgnoreCase))
                                result.Add(relatedFile);
                        }
                    }
                    catch (Exception)
                    { }
                }
            }
            return result;
        }
    }

    public class SafeRepositoryFile
    {
        /// <summary>
        /// Created empty in the constructor, so RelatedFiles is never null; the getter returns this
        /// same list, so callers can also change it directly.
        /// </summary>
        private List<SafeRepositoryFile> mRelatedFiles;

        public SafeRepositoryFile(String id, String name, IEnumerable<String> tags, string version)
        {
            this.Id = id;
            this.Name = name;
            this.Tags = tags;
            this.Version = version;
            mRelatedFiles = new List<SafeRepositoryFile>();
        }

        public String Id { get; private set; }

        public String Name { get; private set; }

        public IEnumerable<String> Tags { get; private set; }

        public string Version { get; private set; }

        public List<SafeRepositoryFile> RelatedFiles
        {
            get { return mRelatedFiles; }
        }

        /// <summary>
        /// Does not check for duplicates; adding the same file twice stores it twice.
        /// </summary>
        public void AddRelatedFile(SafeRepositoryFile relatedFile)
        {
            this.mRelatedFiles.Add(relatedFile);
        }

        public void RemoveRelatedFile(SafeRepositoryFile relatedFile)
        {
            this.mRelatedFiles.Remove(relatedFile);
        }
    }

    /// <summary>
    /// Adds the metadata of a file listed for download; any of these values may be null, since the
    /// constructor stores whatever it is given.
    /// </summary>
    public class SafeRepositoryDownloadFile : SafeRepositoryFile
    {
        public SafeRepositoryDownloadFile(String id, String name, IEnumerable<String> tags, string version, long? size,
            DateTime? creationDate, DateTime? lastModificationDate, String extension, String type, String url)
            : base(id, name, tags, version)
        {
            this.Size = size;
            this.CreationDate = creationDate;
            this.LastModificationDate = lastModificationDate;
            this.Extension = extension;
            this.Type = type;
            this.Url = url;
        }

        public long? Size { get; private set; }

        public DateTime? CreationDate { get; private set; }

        public DateTime? LastModificationDate { get; private set; }

        public String Extension { get; private set; }

        public String Type { get; private set; }

        public String Url { get; private set; }
    }

    public class SafeRepositoryUploadFile : SafeRepositoryFile
    {
        public SafeRepositoryUploadFile(String id, String name, String path, IEnumerable<String> tags, string version, bool incrementMajorVersion)
            : base(id, name, tags, version)
        {
            this.Path = path;
            this.IncrementMajorVersion = incrementMajorVersion;
        }

        public String Path { get; private set; }

        /// <summary>
        /// Unlike the other properties, this one has a public setter, so it can be changed after
        /// construction, before the upload is made.
        /// </summary>
        public bool IncrementMajorVersion { get; set; }
    }
}

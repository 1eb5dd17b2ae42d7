/*
 * Keeps the program's file types, editors, open files and comparators, and stores the types and
 * external editors in an XML settings file. Initialize records the folder and then Load reads
 * editors before types, because a type's Editor entries are linked by name to editors already in
 * the collection; Save writes the same element shape back. Related files of a base file come from
 * GetRelatedPaths, and the rename, copy, delete and existence methods each filter its result to
 * files that exist. Editor groups are kept by name and are asked to repair their editors in
 * AddNonDefaultEditors, which Repair calls.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Linq;

using Melrovex.Common;

using Studio.Data.Facade.FilesManagement.FileEditorsGroups;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.FilesManagement
{
    /// <summary>
    /// The file types (with their related files), the editors and the open files of the program.
    /// Types and external editors are kept in an XML file in the folder given to Initialize (the
    /// user's application data folder when none is given); the editor groups registered here
    /// repair their own editors.
    /// </summary>
    public class FilesManager : IFilesManager, IEditorsGroupsManager
    {
        #region Fields

        private const string SettingsFileName = "studio_files.xml";
        /// <summary>
        /// Resolved through FileExternalEditor.FindRealPath by both CheckTextEditor and
        /// OpenTextFile.
        /// </summary>
        private const string TextEditor = "notepad.exe";

        private readonly FileTypesCollection mTypes = new FileTypesCollection();
        private readonly FileEditorsCollection mEditors = new FileEditorsCollection();
        private readonly FilesDictionary mOpenFiles = new FilesDictionary();
        private readonly FileComparatorsCollection mComparators = new FileComparatorsCollection();
        /// <summary>
        /// Editor groups by name. RegisterGroup replaces an entry with the same name instead of
        /// throwing.
        /// </summary>
        private readonly Dictionary<string, IFileEditorsGroup> mGroups = new Dictionary<string, IFileEditorsGroup>();
        /// <summary>
        /// Settings folder set by Initialize. While it is null, SettingsFilePath uses the per-user
        /// application data folder built from the WinForms company name, product name and version.
        /// </summary>
        private string mPath;

        #endregion

        #region Events

        public event EventHandler Initialized;
        public event EventHandler Saved;

        #endregion

        #region Properties

        public FileTypesCollection Types { get { return this.mTypes; } }
        public FileEditorsCollection Editors { get { return this.mEditors; } }
        public FilesDictionary OpenFiles { get { return this.mOpenFiles; } }
        public FileComparatorsCollection Comparators { get { return this.mComparators; } }
        public bool IsInitialized { get; private set; }

        public string ModbusInstallationPath { get { return AppDomain.CurrentDomain.BaseDirectory; } }
        public string CourierInstallationPath { get { return AppDomain.CurrentDomain.BaseDirectory; } }
        public string IEC103InstallationPath { get { return AppDomain.CurrentDomain.BaseDirectory; } }

        /// <summary>
        /// Computed on every access, so Load or Save called before Initialize use the fallback
        /// folder, and a later Initialize switches them to the given one.
        /// </summary>
        private string SettingsFilePath
        {
            get
            {
                string folder = this.mPath ?? AppData.UserAppDataPath(System.Windows.Forms.Application.CompanyName,
                    System.Windows.Forms.Application.ProductName, System.Windows.Forms.Application.ProductVersion);
                return Path.Combine(folder, SettingsFileName);
            }
        }

        #endregion

        #region Related files

        /// <summary>
        /// The paths of the files related to a base file: its name with each related type's
        /// extension. Pattern extensions (&lt;regex&gt;) match the files of the folder with the
        /// same name.
        /// </summary>
        private List<string> GetRelatedPaths(string baseFileFullPath, int protocolType)
        {
            List<string> paths = new List<string>();
            FileType type = this.mTypes.GetFileType(Path.GetExtension(baseFileFullPath), protocolType);
            // A base extension with no type for this protocol gives an empty list. Every caller
            // then does nothing or returns an empty or false result.
            if (type == null)
            {
                return paths;
            }
            foreach (RelatedFileType related in type.RelatedTypes)
            {
                if (related.RelatedType.IsRegexExtension)
                {
                    string folder = Path.GetDirectoryName(baseFileFullPath);
                    // A missing folder skips only this pattern type; the other related types are
                    // still produced.
                    if (!Directory.Exists(folder))
                    {
                        continue;
                    }
                    string name = Path.GetFileNameWithoutExtension(baseFileFullPath);
                    foreach (string file in Directory.GetFiles(folder, name + ".*"))
                    {
                        // A file counts when its own extension resolves, under the same protocol,
                        // to this very related type object. The base file itself is excluded by an
                        // exact, case-sensitive string comparison.
                        if (file != baseFileFullPath && this.mTypes.GetFileType(Path.GetExtension(file), protocolType) == related.RelatedType)
                        {
                            paths.Add(file);
                        }
                    }
                }
                else
                {
                    // Example: base C:\data\dev.abc with a related NoDotExtension of xyz gives
                    // C:\data\dev.xyz. The path is added whether or not that file exists.
                    paths.Add(Path.ChangeExtension(baseFileFullPath, related.RelatedType.NoDotExtension));
                }
            }
            return paths;
        }

        public void RenameRelatedFiles(string baseFileOldFullPath, string baseFileNewFullPath, int protocolType)
        {
            foreach (string oldPath in this.GetRelatedPaths(baseFileOldFullPath, protocolType).Where(System.IO.File.Exists))
            {
                // Keeps each related file's extension and takes the folder and name of the new
                // base. For example, related C:\a\x.xyz with new base D:\b\y.abc gives D:\b\y.xyz.
                string newPath = Path.Combine(Path.GetDirectoryName(baseFileNewFullPath),
                    Path.GetFileNameWithoutExtension(baseFileNewFullPath) + Path.GetExtension(oldPath));
                // File.Move throws if the target exists. Nothing catches the exception, so the
                // loop stops and the files moved before it stay moved.
                System.IO.File.Move(oldPath, newPath);
            }
        }

        public void CopyRelatedFiles(string srcFullPath, string destFullPath, int protocolType)
        {
            // Never overwrites and shows no message box; failures are only logged.
            this.CopyRelatedFiles(srcFullPath, destFullPath, protocolType, false, false);
        }

        public void CopyRelatedFiles(string srcFullPath, string destFullPath, int protocolType, bool overwrite, bool showMsg)
        {
            foreach (string srcPath in this.GetRelatedPaths(srcFullPath, protocolType).Where(System.IO.File.Exists))
            {
                string destPath = Path.Combine(Path.GetDirectoryName(destFullPath),
                    Path.GetFileNameWithoutExtension(destFullPath) + Path.GetExtension(srcPath));
                // When overwrite is false, an existing destination is skipped before File.Copy, so
                // no exception is raised for it.
                if (System.IO.File.Exists(destPath) && !overwrite)
                {
                    continue;
                }
                // A failed copy is logged, and also shown when showMsg is true. The loop then
                // continues with the next related file.
                try
                {
                    System.IO.File.Copy(srcPath, destPath, overwrite);
                }
                catch (Exception exception)
                {
                    EventLogger.Instance.WriteException(exception);
                    if (showMsg)
                    {
                        System.Windows.Forms.MessageBox.Show(exception.Message);
                    }
                }
            }
        }

        /// <summary>
        /// Copies the log files (*.log) of one folder to another.
        /// </summary>
        public void CopyRelatedLogFiles(DataFileFolder srcFolder, DataFileFolder dstFolder)
        {
            // Both folders are resolved through FileUtilities.GetFullPath. A missing source does
            // nothing, a missing destination is created, and log files of the same name already
            // there are overwritten.
            string srcPath = FileUtilities.GetFullPath(srcFolder);
            string dstPath = FileUtilities.GetFullPath(dstFolder);
            if (!Directory.Exists(srcPath))
            {
                return;
            }
            Directory.CreateDirectory(dstPath);
            foreach (string file in Directory.GetFiles(srcPath, "*.log"))
            {
                System.IO.File.Copy(file, Path.Combine(dstPath, Path.GetFileName(file)), true);
            }
        }

        public void DeleteRelatedFiles(string baseFileFullPath, int protocolType)
        {
            foreach (string path in this.GetRelatedPaths(baseFileFullPath, protocolType).Where(System.IO.File.Exists))
            {
                // Clears attributes such as read-only first, since File.Delete refuses to delete
                // read-only files.
                System.IO.File.SetAttributes(path, FileAttributes.Normal);
                System.IO.File.Delete(path);
            }
        }

        public bool ExistRelatedFiles(string baseFileFullPath, int protocolType)
        {
            // Only related files count, so a base file with no existing related files gives false
            // even when the base file itself exists.
            return this.GetExistRelatedFiles(baseFileFullPath, protocolType).Count > 0;
        }

        /// <summary>
        /// The base file and its related files that exist.
        /// </summary>
        public List<string> GetExistFiles(string baseFileFullPath, int protocolType)
        {
            List<string> files = new List<string>();
            if (System.IO.File.Exists(baseFileFullPath))
            {
                // The base file comes first and is left out if it does not exist; the related
                // files follow as full paths.
                files.Add(baseFileFullPath);
            }
            files.AddRange(this.GetExistRelatedFiles(baseFileFullPath, protocolType, true));
            return files;
        }

        public List<string> GetExistRelatedFiles(string baseFileFullPath, int protocolType)
        {
            return this.GetExistRelatedFiles(baseFileFullPath, protocolType, true);
        }

        public List<string> GetExistRelatedFiles(string baseFileFullPath, int protocolType, bool returnFullPath)
        {
            // With returnFullPath false, the result holds bare file names such as dev.xyz instead
            // of full paths.
            return this.GetRelatedPaths(baseFileFullPath, protocolType)
                .Where(System.IO.File.Exists)
                .Select(path => returnFullPath ? path : Path.GetFileName(path))
                .ToList();
        }

        public string[] CheckReadOnlyFiles(string baseFileFullPath, int protocolType)
        {
            // Tests the ReadOnly attribute bit on the base file and on its existing related files.
            return this.GetExistFiles(baseFileFullPath, protocolType)
                .Where(path => (System.IO.File.GetAttributes(path) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                .ToArray();
        }

        #endregion

        #region Editors

        /// <summary>
        /// An external editor is valid when its program is found; with repair, an invalid one is
        /// removed from the editors.
        /// </summary>
        public bool ValidateEditor(IFileEditor editor, bool repair)
        {
            // An editor that is not a FileExternalEditor always passes. An external editor is
            // valid when the file at its ExpandedPath exists.
            FileExternalEditor external = editor as FileExternalEditor;
            if (external == null)
            {
                return true;
            }
            bool valid = System.IO.File.Exists(external.ExpandedPath);
            // With repair set, an invalid external editor is removed by name, but the method still
            // returns false: the result reports validity, not removal.
            if (!valid && repair && this.mEditors.Contains(external.Name))
            {
                this.mEditors.Remove(external.Name);
            }
            return valid;
        }

        public void LaunchExternalEditor(FileExternalEditor editor, string arguments = "")
        {
            // Null or empty arguments give an empty parameter list; otherwise the whole string
            // becomes a single list item.
            List<string> parameters = new List<string>();
            if (!string.IsNullOrEmpty(arguments))
            {
                parameters.Add(arguments);
            }
            editor.Start(editor.ExpandedPath, parameters, editor.WorkDirectory, editor.SingleInstanceAllowed);
        }

        public bool OpenTextFile(string fileFullPath, DockPanel panel)
        {
            // Returns false without starting anything when the text editor program is not found.
            if (!this.CheckTextEditor())
            {
                return false;
            }
            return FileExternalEditor.StartProcess(FileExternalEditor.FindRealPath(TextEditor), fileFullPath);
        }

        public bool CheckTextEditor()
        {
            return System.IO.File.Exists(FileExternalEditor.FindRealPath(TextEditor));
        }

        /// <summary>
        /// The files among these that are open in an editor.
        /// </summary>
        public IFileProxy[] CheckOpenedFiles(IFileProxy[] files)
        {
            // Returns the files held in OpenFiles, in input order. A null array throws from LINQ's
            // Where.
            return files.Where(file => this.mOpenFiles.Contains(file)).ToArray();
        }

        public List<IFileEditor> SortEditors(List<IFileEditor> editorsList)
        {
            // Sorts a copy, so the caller's list keeps its order.
            List<IFileEditor> sorted = new List<IFileEditor>(editorsList);
            sorted.Sort(new EditorsSorter());
            return sorted;
        }

        /// <summary>
        /// Lets every registered editors group repair (or add) its editors.
        /// </summary>
        public void AddNonDefaultEditors(bool repair)
        {
            foreach (IFileEditorsGroup group in this.mGroups.Values)
            {
                // Each group's exception is logged and swallowed, so the remaining groups still
                // run.
                try
                {
                    group.RepairEditors(this);
                }
                catch (Exception exception)
                {
                    EventLogger.Instance.WriteException(exception);
                }
            }
        }

        #endregion

        #region Types, load and save

        public void Repair(bool onlyEditors)
        {
            // Loops over a snapshot because ValidateEditor can remove editors from mEditors during
            // the loop. The order is fixed: invalid external editors are dropped first, then the
            // groups repair theirs, then the types are reloaded unless onlyEditors is set.
            foreach (IFileEditor editor in this.mEditors.ToList())
            {
                this.ValidateEditor(editor, true);
            }
            this.AddNonDefaultEditors(true);
            if (!onlyEditors)
            {
                this.RepairTypes();
            }
        }

        /// <summary>
        /// Restores the file types saved in the settings file.
        /// </summary>
        public void RepairTypes()
        {
            // The types are cleared before the file is read, so a missing or unreadable settings
            // file leaves no file types at all.
            this.mTypes.Clear();
            XDocument document = this.ReadSettings();
            if (document != null)
            {
                this.LoadTypes(document);
            }
        }

        public void Initialize(string path)
        {
            // mPath must be set before Load, because SettingsFilePath reads it.
            this.mPath = path;
            this.Load();
            // Set only after Load returns. If Load throws, IsInitialized stays false and
            // Initialized is not raised.
            this.IsInitialized = true;
            if (this.Initialized != null)
            {
                this.Initialized(this, EventArgs.Empty);
            }
        }

        public void Load()
        {
            XDocument document = this.ReadSettings();
            // Without a readable settings file, Load returns before touching either editors or
            // types.
            if (document == null)
            {
                return;
            }
            foreach (XElement editor in document.Root.Elements("Editor"))
            {
                string name = (string)editor.Attribute("Name");
                // An editor already present under this name keeps priority over the file entry. A
                // missing LockStudio attribute defaults to true.
                if (!this.mEditors.Contains(name))
                {
                    this.mEditors.Add((string)editor.Attribute("Id"), name, (string)editor.Attribute("Path"),
                        (string)editor.Attribute("Arguments"), (bool?)editor.Attribute("LockStudio") ?? true);
                }
            }
            // The types are rebuilt only after the editors are added, because LoadTypes links each
            // type's Editor entries to editors by name.
            this.mTypes.Clear();
            this.LoadTypes(document);
        }

        public void Save()
        {
            this.Save(true);
        }

        public void Save(bool sEvent)
        {
            // The root is written as FilesManager with Type and Editor children, using the same
            // element and attribute names that Load and LoadTypes read back.
            XElement root = new XElement("FilesManager");
            foreach (FileType type in this.mTypes)
            {
                root.Add(new XElement("Type",
                    new XAttribute("Protocol", type.ProtocolType),
                    new XAttribute("Name", type.Name),
                    new XAttribute("Extension", type.Extension),
                    type.RelatedTypes.Select(related => new XElement("Related",
                        new XAttribute("Extension", related.RelatedType.Extension),
                        new XAttribute("Protocol", related.RelatedType.ProtocolType),
                        new XAttribute("IsRequired", related.IsRequired),
                        new XAttribute("IsDefault", related.IsDefault))),
                    type.RelatedEditors.Select(editor => new XElement("Editor", new XAttribute("Name", editor.Name)))));
            }
            // Only external editors are written. Null Id, Path and Arguments become empty strings,
            // since XAttribute rejects a null value.
            foreach (FileExternalEditor editor in this.mEditors.OfType<FileExternalEditor>())
            {
                root.Add(new XElement("Editor",
                    new XAttribute("Id", editor.IDName ?? string.Empty),
                    new XAttribute("Name", editor.Name),
                    new XAttribute("Path", editor.Path ?? string.Empty),
                    new XAttribute("Arguments", editor.Arguments ?? string.Empty),
                    new XAttribute("LockStudio", editor.LockStudio)));
            }
            // Creates the folder first, so saving into an application data folder that does not
            // exist yet does not fail.
            Directory.CreateDirectory(Path.GetDirectoryName(this.SettingsFilePath));
            new XDocument(root).Save(this.SettingsFilePath);

            // Save() passes true; Save(false) writes the file without raising Saved.
            if (sEvent && this.Saved != null)
            {
                this.Saved(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Adds a file type unless one with this extension and protocol is there; returns the
        /// type of that extension and protocol.
        /// </summary>
        public FileType InstallFileType(string extenstion, int protocolType, string name)
        {
            // Looks up by extension and protocol. An existing type is returned unchanged, so a
            // different name passed in is not applied to it.
            FileType type = this.mTypes.GetFileType(extenstion, protocolType);
            if (type == null)
            {
                type = this.mTypes.Add(protocolType, name, extenstion);
            }
            return type;
        }

        private XDocument ReadSettings()
        {
            // Null stands for either no file or a file that failed to parse, in which case the
            // exception is logged; callers treat both cases alike.
            if (!System.IO.File.Exists(this.SettingsFilePath))
            {
                return null;
            }
            try
            {
                return XDocument.Load(this.SettingsFilePath);
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException(exception);
                return null;
            }
        }

        private void LoadTypes(XDocument document)
        {
            // The first pass installs every type, so the second pass can resolve Related entries
            // that point to types listed later in the file.
            foreach (XElement type in document.Root.Elements("Type"))
            {
                // The explicit int conversion throws if the Protocol attribute is missing.
                this.InstallFileType((string)type.Attribute("Extension"), (int)type.Attribute("Protocol"), (string)type.Attribute("Name"));
            }
            foreach (XElement type in document.Root.Elements("Type"))
            {
                FileType fileType = this.mTypes.GetFileType((string)type.Attribute("Extension"), (int)type.Attribute("Protocol"));
                foreach (XElement related in type.Elements("Related"))
                {
                    FileType relatedType = this.mTypes.GetFileType((string)related.Attribute("Extension"), (int)related.Attribute("Protocol"));
                    // Related entries that name an unknown type, or a type already related, are
                    // skipped.
                    if (relatedType != null && !fileType.ContainsRelatedType(relatedType))
                    {
                        fileType.RelatedTypes.Add(new RelatedFileType(relatedType, (bool)related.Attribute("IsRequired"), (bool)related.Attribute("IsDefault")));
                    }
                }
                // The type's editors, by name: the modules' own editors and the external ones loaded.
                foreach (XElement editor in type.Elements("Editor"))
                {
                    string name = (string)editor.Attribute("Name");
                    if (name != null && this.mEditors.Contains(name) && !fileType.RelatedEditors.Contains(this.mEditors[name]))
                    {
                        fileType.RelatedEditors.Add(this.mEditors[name]);
                    }
                }
            }
        }

        #endregion

        #region IEditorsGroupsManager

        public void RegisterGroup(string name, IFileEditorsGroup editorsGroup)
        {
            this.mGroups[name] = editorsGroup;
        }

        public void UnregisterGroup(string name)
        {
            // Removing a name that is not registered does nothing.
            this.mGroups.Remove(name);
        }

        public object this[string name]
        {
            get
            {
                IFileEditorsGroup group;
                // An unknown name gives null instead of throwing.
                return this.mGroups.TryGetValue(name, out group) ? group : null;
            }
        }

        public bool Contains(string name)
        {
            return this.mGroups.ContainsKey(name);
        }

        #endregion
    }
}

/*
 * Keeps four Java-based editors in a files manager in step with an installation found through the
 * registry. RepairEditors looks up a release name and then that release's install folder,
 * returning false without touching the editors when none is found. For each table row it resolves
 * the launcher and classes folder, checks for the row's .class file and builds a -classpath
 * command line; it then adds the editor if missing, updates it if present, and removes a
 * registered one whose class file is absent. The Obsolete attribute has error set, so any
 * reference to this class fails to compile.
 */
using System;
using Melrovex.Registry;
using Microsoft.Win32;

namespace Studio.Data.Facade.FilesManagement.FileEditorsGroups
{
    [Obsolete("Editors represented by the class are not present in LANRATEC", true)]
    internal class P740EditorsGroup : IFileEditorsGroup
    {
        #region Fields
        /// <summary>
        /// Value under the main key whose text names the release subkey to open.
        /// </summary>
        private static readonly string RELEASE_REG_KEY = "Release";
        /// <summary>
        /// Value inside the release subkey that holds the install folder.
        /// </summary>
        private static readonly string PATH_REG_KEY = "Path";
        /// <summary>
        /// Rows are read by position: 0 name, used as both ID and display name; 1 launcher path
        /// under the install folder; 2 classes folder; 3 main class name; 4 arguments passed after
        /// the class; 5 to 8 the shortcut, editable, removable and built-in flags; 9 order as an
        /// int; 10 the studio-locked flag. RepairEditors casts each cell by this position, so
        /// columns must keep their order and types. There is no single-instance column, so that
        /// property is never set here.
        /// </summary>
        private static readonly object[,] EDITORS = {
                                                           { "Dynamic Synoptic", 
                                                             "_jvm\\bin\\javaw.exe",
                                                             "classes",
                                                             "appTopoDynamique",
                                                             "/LANGUAGE=en,US",
                                                             true, // createShortCut
                                                             true, // isEditable
                                                             false, // isRemovable
                                                             true, // isBuildIn
                                                             14, // order
                                                             true // studioLocke
                                                         },
                                                         { "P740 File Merger", 
                                                            "_jvm\\bin\\javaw.exe",
                                                            "classes",
                                                            "appSetting",
                                                            "/LANGUAGE=en,US",
                                                            true, // createShortCut
                                                            true, // isEditable
                                                            false, // isRemovable
                                                            true, // isBuildIn
                                                            15, // order
                                                            true // studioLocke
                                                        },
                                                        { "Scheme Editor", 
                                                            "_jvm\\bin\\javaw.exe",
                                                            "classes",
                                                            "appEditeur",
                                                            "/LANGUAGE=en,US",
                                                            true, // createShortCut
                                                            true, // isEditable
                                                            false, // isRemovable
                                                            true, // isBuildIn
                                                            16, // order
                                                            true // studioLocke
                                                        },
                                                        { "Synoptic",
                                                            "_jvm\\bin\\javaw.exe",
                                                            "classes",
                                                            "appSynoptique",
                                                            "/LANGUAGE=en,US",
                                                            true, // createShortCut
                                                            true, // isEditable
                                                            false, // isRemovable
                                                            true, // isBuildIn
                                                            17, // order
                                                            true //studioLocked
                                                       }
                                                   };
        #endregion


        /// <summary>
        /// Path returned by registry key 
        /// </summary>
        /// <returns></returns>
        private static string ObtainAppDirectory()
        {
            string result = string.Empty;

            try
            {
                // Two steps: the main key gives a release name, and the subkey of that name gives
                // the path. Every exception is swallowed, so a missing key, release or value, or a
                // read error, all end in an empty string.
                RegistryKey localMachine = AppRegistry.OpenLocMachineCompanySubKey("FennoZa Topology");
                // General key does not exist, means that application is not installed...
                if (localMachine != null)
                {
                    // get the release key
                    string release = (string)localMachine.GetValue(RELEASE_REG_KEY, "");

                    // and retrieve the path of the current folder of studio
                    RegistryKey releaseKey = localMachine.OpenSubKey(release);
                    // If the release subkey cannot be opened, the result stays empty and only the
                    // main key is closed.
                    if (releaseKey != null)
                    {
                        result = (string)releaseKey.GetValue(PATH_REG_KEY, "");
                        releaseKey.Close();
                    }
                    localMachine.Close();
                }
            }
            catch
            {
            }
            return result;
        }

        #region IFileEditorsGroup Members

        /// <summary>
        /// Create or update editors 
        /// </summary>
        /// <param name="fm"></param>
        /// <returns></returns>
        public bool RepairEditors(IFilesManager fm)
        {
            // result is never changed below, so true means an install folder was found, not that
            // every row was handled.
            bool result = true;
            string appFolderPath = ObtainAppDirectory();

            // Without an install folder the editors are left untouched.
            if (string.IsNullOrEmpty(appFolderPath))
                return false;

            int editorsCount = 0;
            if (EDITORS != null)
            {
                editorsCount = EDITORS.GetLength(0);
            }

            // Launcher example: folder D:\App with _jvm\bin\javaw.exe gives
            // D:\App\_jvm\bin\javaw.exe when that file exists, otherwise just javaw.exe. The
            // classes folder is resolved the same way, becoming the bare name classes when
            // D:\App\classes is missing.
            for (int i = 0; i < editorsCount; ++i)
            {
                //Editor full path
                string editorFullPath = GetFullPath(appFolderPath, (string)EDITORS[i, 1]);

                //P740File path
                string p740FileFullPath = GetFullPath(appFolderPath, (string)EDITORS[i, 2]);

                //Class path
                //P740MergerDir exists? e.g:\Studio9\Bin\P740Merger
                bool p740ClassExists = false;
                // The class file sits in the resolved classes folder, e.g. D:\App\classes plus
                // appSetting gives D:\App\classes\appSetting.class; if the folder fell back to the
                // bare name, the check runs against a path relative to the current directory.
                string p740ClassFullPath = GetFullPath(p740FileFullPath, string.Format("{0}.class", (string)EDITORS[i, 3]));
                // A failing existence check counts as a missing class file, which leads to the
                // editor being removed or not added.
                try
                {
                    p740ClassExists = System.IO.File.Exists(p740ClassFullPath);
                }
                catch
                {
                }

                //Editor path : Do not need anymore the merger file, the file is included in the Dynamic Synoptic Editor
                string newArguments = string.Format("-classpath \"{0}\" {1} {2}", 
					p740FileFullPath, (string)EDITORS[i, 3], (string)EDITORS[i, 4]);

                //Check editor exists : P740FileMergerEditor Ok, DynamicSynopticEditor KaputEditor
                if (!fm.Editors.Contains((string)EDITORS[i, 0]))
                {
                    // Created only when its class file exists; a missing editor with no class file
                    // is skipped. The arguments set below have the form -classpath "<classes
                    // folder>" <class name> <column 4>.
                    if (p740ClassExists)
                    {
                        //Create editor
                        FileExternalEditor newEditor = fm.Editors.Add(
                            (string)EDITORS[i, 0], //IDName
                            (string)EDITORS[i, 0], //Name
                            editorFullPath,
                            (string)EDITORS[i, 2] //ExecutablePath
                            ) as FileExternalEditor;

                        // The Add result is cast with as, so if it is not a FileExternalEditor no
                        // property below is set.
                        if (newEditor != null)
                        {
                            // The fourth Add argument is column 2's folder name; the full command
                            // line is stored in Arguments here, and the install folder becomes the
                            // working directory.
                            newEditor.Arguments = newArguments;
                            newEditor.AddShortcut = (bool)EDITORS[i, 5];
                            newEditor.IsEditable = (bool)EDITORS[i, 6];
                            newEditor.IsRemovable = (bool)EDITORS[i, 7];
                            newEditor.IsBuildIn = (bool)EDITORS[i, 8];
                            newEditor.Order = (int)EDITORS[i, 9];
                            newEditor.LockStudio = (bool) EDITORS[i, 10];
                            newEditor.WorkDirectory = appFolderPath;
                        }
                    }
                }
                else if (p740ClassExists)
                {
                    //Update editor
                    FileExternalEditor currentEditor = fm.Editors[(string)EDITORS[i, 0]] as FileExternalEditor;

                    // Path, arguments, flags, order and working directory are all overwritten from
                    // the row and the freshly resolved paths on each run.
                    currentEditor.Path = editorFullPath;
                    currentEditor.Arguments = newArguments;
                    currentEditor.AddShortcut = (bool)EDITORS[i, 5];
                    currentEditor.IsEditable = (bool)EDITORS[i, 6];
                    currentEditor.IsRemovable = (bool)EDITORS[i, 7];
                    currentEditor.IsBuildIn = (bool)EDITORS[i, 8];
                    currentEditor.Order = (int)EDITORS[i, 9];
                    currentEditor.LockStudio = (bool) EDITORS[i, 10];
                    currentEditor.WorkDirectory = appFolderPath;
                }
                else
                {
                    //Remove Editor
                    fm.Editors.Remove((string)EDITORS[i, 0]);
                }
            }

            return result;
        }

        #endregion

        private static string GetFullPath(string baseFolderPath, string filePath)
        {
            string fullPath = CombinePath(baseFolderPath, filePath);

            // Neither a file nor a folder at the combined path: only the text after the last
            // backslash is kept.
            if (!System.IO.File.Exists(fullPath) && !System.IO.Directory.Exists(fullPath))
            {
                fullPath = filePath;
                if (fullPath.Contains("\\"))
                {
                    fullPath = fullPath.Remove(0, fullPath.LastIndexOf("\\") + 1);
                }
            }
            return fullPath;
        }

        private static string CombinePath(string path1, string path2)
        {
            path1 = GetDirectoryName(path1);
            // Each leading .. is removed together with the character after it, and path1 goes
            // through GetDirectoryName once more per removal.
            while (path2.StartsWith(".."))
            {
                path1 = GetDirectoryName(path1);
                path2 = path2.Remove(0, 3);
            }
            // An empty base returns path2 as given; otherwise Path.Combine joins the two.
            return (string.IsNullOrEmpty(path1))
                ? path2
                : System.IO.Path.Combine(path1, path2);
        }

        private static string GetDirectoryName(string path)
        {
            // Null or empty gives an empty string, which CombinePath treats as no base folder.
            if (string.IsNullOrEmpty(path))
                return string.Empty;

            path = path.Trim();
            // The added backslash makes Path.GetDirectoryName return the folder itself, e.g.
            // C:\App stays C:\App instead of C:\.
            if (path[path.Length - 1] != '\\')
                path = string.Format("{0}\\", path);
            return (System.IO.Path.GetDirectoryName(path) ?? string.Empty);
        }
    }
}

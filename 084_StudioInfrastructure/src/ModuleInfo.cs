using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Studio.Logger;

namespace Studio.Infrastructure
{
    /// <summary>
    /// Обертка для хранения информации о модуле.
    /// </summary>
    [Serializable]
    public class ModuleInfo
    {
        /// <summary>
        /// Whether loading of the module at startup is requested.
        /// </summary>
        public bool LoadAtStartup { get; set; }

        /// <summary>
        /// Returns the filename of the module,
        /// aka. like "Somewhere/Somewhat/DLL.Dll"
        /// </summary>
        public string AssemblyFile { get; set; }        

        /// <summary>
        /// Returns the location of the module,
        /// aka. like "Somewhere/Somewhat/DLL.Dll NAME.Dll" which points to an actual DLL file.
        /// Cannot be set from external sources.
        /// </summary>
        public string Location
        {
            get
            {
                // An empty or malformed AssemblyFile yields an empty Location.
                if (!ModuleToolbox.CheckPathForm(this.AssemblyFile))
                    return string.Empty;

                string path = AssemblyFile;
                
                try
                {
                    // Relative paths resolve against the application folder, e.g. "Modules\A.dll"
                    // becomes StartupPath\Modules\A.dll.
                    if (Path.IsPathRooted(path) == false)
                        path = Path.Combine(Application.StartupPath, AssemblyFile);                   
                }
                catch (Exception)
                {
                    return string.Empty;
                }

                return path;              
            }           
        }

        /// <summary>
        /// Returns whether the assembly is currently loaded in the application domain.
        /// </summary>
        public bool Loaded
        {
            get
            {
                // Matched by exact Location string against loaded assemblies, so a differently
                // cased or formatted path reads as not loaded.
                Assembly loadedAssembly = ModuleToolbox.GetAssembly(this.Location);
                if (loadedAssembly != null)
                {
                    if (string.IsNullOrEmpty(Location))
                        return false;
                    return true;
                }
                return false;
            }
        }



        #region Constructor

        /// <summary>
        /// Creates a new instance of the ModuleInfo class with default values
        /// </summary>
        public ModuleInfo()
            : this(string.Empty, false)
        {
        }

        /// <summary>
        /// Creates a new instance of the ModuleInfo class with default settings.
        /// </summary>
        /// <param name="assemblyFile">The file name of this module's assembly.</param>
        /// <param name="loadAtStartup">Whether loading at startup of this module is requested or not.</param>
        public ModuleInfo(string assemblyFile, bool loadAtStartup)
        {
            AssemblyFile = assemblyFile;
            LoadAtStartup = loadAtStartup;
        }

        #endregion

        public bool Validate()
        {
            return ModuleInfo.Validate(this);
        }

        /// <summary>
        /// Valid means a well-formed path whose resolved file exists now.
        /// </summary>
        private static bool Validate(ModuleInfo info)
        {
            if (!ModuleToolbox.CheckPathForm(info.AssemblyFile))
                return false;

            return File.Exists(info.Location);
        }
    }
}

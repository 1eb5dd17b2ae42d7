/*
 * Manages a list of module descriptions that is saved to and read from an XML file, and creates
 * and caches module instances from their assemblies. LoadConfiguration reads the file into the
 * list. When the file is missing, empty or unreadable, it first writes defaults from
 * OnRestoreDefaults. SaveConfiguration writes the current list back. GetModuleInstance resolves a
 * description's Location, loads that assembly or reuses one already loaded, and instantiates its
 * PanelModule type, caching the instance by Location.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Serialization;
using Melrovex.Common;

namespace Studio.Infrastructure
{
    public class GenericModulesManager<ModuleClass, ModuleInfoClass>
        where ModuleClass : class, IModule
        where ModuleInfoClass : ModuleInfo, new()
    {
        /// <summary>
        /// The module descriptions in memory: LoadConfiguration and RestoreDefaults replace the
        /// contents, Add and Remove edit them, and SaveConfiguration writes them out.
        /// </summary>
        private readonly GenericModuleInfoCollection<ModuleClass, ModuleInfoClass> mModules =
            new GenericModuleInfoCollection<ModuleClass, ModuleInfoClass>();

        /// <summary>
        /// Созданные экземпляры классов (Dll файлов)
        /// </summary>
        private readonly Dictionary<string, ModuleClass> mInstances = new Dictionary<string, ModuleClass>();

        /// <summary>
        /// Экземпляры модулей Studio.
        /// </summary>
        protected Dictionary<string, ModuleClass> Instances
        {
            get
            {
                return this.mInstances;
            }
        }

        /// <summary>
        /// Joined with ConfigurationFilePath to form ConfigurationFileLocation.
        /// </summary>
        private string mConfigurationFileName = "modules.xml";
        /// <summary>
        /// The file name of the configuration file.
        /// </summary>
        public string ConfigurationFileName
        {
            get
            {
                return this.mConfigurationFileName;
            }
            set
            {
                this.mConfigurationFileName = value;
            }
        }

        /// <summary>
        /// Defaults to a per-user application data folder built from the application's company
        /// name, product name and version, evaluated when the manager is created.
        /// </summary>
        private string mConfigurationFilePath = AppData.UserAppDataPath(Application.CompanyName,
                                                    Application.ProductName,
                                                    Application.ProductVersion);
        public string ConfigurationFilePath
        {
            get
            {
                return this.mConfigurationFilePath;
            }
            set
            {
                this.mConfigurationFilePath = value;
            }
        }

        /// <summary>
        /// Clears the list and lets the subclass refill it while holding a lock on this instance.
        /// If the hook throws, the exception is swallowed and whatever it added before failing is
        /// kept.
        /// </summary>
        public void RestoreDefaults()
        {
            // set default modules info
            lock (this)
            {
                this.mModules.Clear();
                try
                {
                    this.OnRestoreDefaults();
                }
                catch (Exception)
                {
                }
            }
        }

        protected virtual void OnRestoreDefaults()
        {

        }        

        public void LoadConfiguration()
        {
            // if the file is not found
            FileInfo file = new FileInfo(this.ConfigurationFileLocation);
            // A missing or zero-length file is replaced with defaults first, and reading then
            // continues from the file just written.
            if (!file.Exists || file.Length <= 0)
            {
                this.RestoreDefaults();
                this.SaveConfiguration();
            }

            // get an xml serializable collection first
            ModuleInfoClass[] array = null;
            // If the defaults could not be saved, opening fails here and the catch restores and
            // saves defaults again. Malformed XML takes the same path, so the file is overwritten
            // with defaults.
            try
            {
                using (FileStream streamIn = new FileStream(this.ConfigurationFileLocation, FileMode.Open))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof (ModuleInfoClass[]));
                    array = serializer.Deserialize(streamIn) as ModuleInfoClass[];
                }
            }
            catch (Exception)
            {
                this.RestoreDefaults();
                this.SaveConfiguration();
            }

            // there is no valid configuration data
            if (array == null)
            {
                // The list keeps the defaults restored above; it is not cleared.
                return;
            }

            // clear the existing collection and add the deserialized entries
            lock (this)
            {
                // The whole list is replaced only after the file was read successfully.
                this.mModules.Clear();
                foreach (ModuleInfoClass module in array)
                {
                    try
                    {
                        this.mModules.Add(module);
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// FileMode.Create creates or truncates the file. A missing directory or any serialization
        /// error throws inside the try, and the method returns false without reporting why.
        /// </summary>
        public bool SaveConfiguration()
        {
            try
            {
                // get the configuration from the module list
                using (FileStream streamOut = new FileStream(this.ConfigurationFileLocation, FileMode.Create))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof (ModuleInfoClass[]));
                    // Writes a copy of the list as ModuleInfoClass[], the same type
                    // LoadConfiguration deserializes.
                    serializer.Serialize(streamOut, this.GetModules());
                }

                return true;
            }
            catch (Exception)
            {
            }
            return false;
        }

        public string ConfigurationFileLocation
        {
            get
            {
                // Example: path D:\Config and name modules.xml give D:\Config\modules.xml; a
                // rooted file name replaces the path entirely.
                return Path.Combine(ConfigurationFilePath, ConfigurationFileName);
            }
        }

        /// <summary>
        /// Compares the path with both the raw AssemblyFile and the resolved Location, exactly and
        /// case-sensitively. Example: an entry with AssemblyFile Plugins\A.dll matches
        /// Plugins\A.dll or that path joined to the startup folder, but not plugins\a.dll.
        /// </summary>
        public bool ContainsModule(string path)
        {
            if (string.IsNullOrEmpty(path))
                return false;

            foreach (ModuleInfoClass item in this.mModules)
            {
                if (path.Equals(item.AssemblyFile))
                    return true;
                if (path.Equals(item.Location))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Looks up loaded instances by their Name, not by file path.
        /// </summary>
        public bool ContainsInstance(string moduleName)
        {
            return (this.GetModuleLoadedInstance(moduleName) != null);
        }

        /// <summary>
        /// There is no check for an existing entry with the same path, so a repeated call adds a
        /// second entry.
        /// </summary>
        public void Add(string path, bool load)
        {
            ModuleInfoClass info = new ModuleInfoClass();
            info.AssemblyFile = path;
            info.LoadAtStartup = load;

            this.Add(info);
        }
        /// <summary>
        /// A null description is ignored.
        /// </summary>
        public void Add(ModuleInfoClass info)
        {
            if (null == info)
                return;

            try
            {
                this.mModules.Add(info);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Removal uses the description's equality. With ModuleInfo's default equality, only the
        /// same object instance is removed, and an absent one is ignored.
        /// </summary>
        public void Remove(ModuleInfoClass info)
        {
            if (null == info)
                return;

            try
            {
                this.mModules.Remove(info);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Gets an array of the currently available modules.
        /// </summary>
        public ModuleInfoClass[] GetModules()
        {
            // Returns a new array, so callers can change it without touching the list.
            return this.mModules.ToArray();
        }


        /// <summary>
        /// Returns null for a malformed path, a missing file or any load failure. A relative path
        /// is resolved against the startup folder. An assembly already loaded from exactly that
        /// location is reused before LoadFrom is tried.
        /// </summary>
        private static Assembly GetAssembly(string path)
        {
            if (!ModuleToolbox.CheckPathForm(path))            
                return null;            

            string modulePath = path;
            if (!Path.IsPathRooted(modulePath))
            {
                modulePath = Path.Combine(Application.StartupPath, path);
            }


            if (!File.Exists(modulePath))
                return null;

            // Save to load here...
            try
            {

                // Load the assembly
                Assembly assembly = ModuleToolbox.GetAssembly(modulePath);

                if (assembly == null)
                {
                    assembly = System.Reflection.Assembly.LoadFrom(modulePath);
                }

                return assembly;
            }
            catch (Exception)
            {
            }

            return null;
        }

        /// <summary>
        /// Uses the first type whose simple name is PanelModule, ignoring case, and creates it
        /// through its public parameterless constructor. Example: with types Foo.Helper and
        /// Foo.PanelModule it picks Foo.PanelModule. The result is null when no such type exists,
        /// when the created object is not a ModuleClass, or when reading the types or constructing
        /// the object throws.
        /// </summary>
        private ModuleClass CreateModuleInstance(ModuleInfoClass info, Assembly assembly)
        {
            // Save to load here...
            if (assembly == null)
                return default(ModuleClass);

            try
            {

                // Find the class type
                string typeName = string.Empty;
                Type[] types = assembly.GetTypes();
                if (types == null)
                    return default(ModuleClass);

                foreach (Type type in types)
                {
                    if (string.Equals(type.Name, "PanelModule", StringComparison.OrdinalIgnoreCase))
                    {
                        typeName = type.FullName;

                        break;
                    }
                }

                if (String.IsNullOrEmpty(typeName))
                    return default(ModuleClass);

                // Create the instance
                ModuleClass instance = assembly.CreateInstance(typeName) as ModuleClass;
                if (instance != null)
                {
                    try
                    {
                        // Keyed by Location. If an instance is already cached there, Add throws,
                        // the exception is swallowed and the hook is skipped, but the new uncached
                        // instance is still returned.
                        this.Instances.Add(info.Location, instance);

                        this.OnModuleInstanceCreated(info, instance);
                    }
                    catch (Exception)
                    {
                    }
                }

                return instance;
            }
            catch (Exception)
            { }

            return default(ModuleClass);
        }        

        protected virtual void OnModuleInstanceCreated(ModuleInfoClass info, ModuleClass obj)
        {

        }

        /// <summary>
        /// Linear search over the cached instances by Name that returns the first match; a null or
        /// empty name gives null.
        /// </summary>
        public ModuleClass GetModuleLoadedInstance(string moduleName)
        {
            if (String.IsNullOrEmpty(moduleName))
                return default(ModuleClass);

            foreach (ModuleClass instance in this.Instances.Values)
            {
                if (moduleName.Equals(instance.Name))
                    return instance;
            }
            return default(ModuleClass);
        } 

        /// <summary>
        /// Only consults the cache and never loads an assembly.
        /// </summary>
        public ModuleClass GetModuleLoadedInstance(ModuleInfoClass info)
        {
            if (this.Instances.ContainsKey(info.Location))
                return this.Instances[info.Location];
                        
            return default(ModuleClass);
        }

        /// <summary>
        /// Instances are cached per Location, so descriptions whose paths resolve to the same file
        /// share one instance. An AssemblyFile that fails the path check yields an empty Location,
        /// which GetAssembly rejects, so the result is null.
        /// </summary>
        public ModuleClass GetModuleInstance(ModuleInfoClass info)
        {
            if (this.Instances.ContainsKey(info.Location))
                return this.Instances[info.Location];

            Assembly assembly = GenericModulesManager<ModuleClass, ModuleInfoClass>.GetAssembly(info.Location);
            if (assembly == null)
                return default(ModuleClass);

            return this.CreateModuleInstance(info, assembly);
        }
    }
}

/*
 * Keeps a single manager of panel plug-in modules and a keyed collection of their created
 * instances, and drives their lifecycle. When the base manager creates a module instance, the hook
 * adds it to Panels, so the collection fills as modules are created. Restoring defaults registers
 * two named panel libraries and then any matching libraries in the startup folder. The
 * collection's Initialize, Install, Load and Uninstall methods each walk every module under a
 * lock. A module that throws is logged and skipped, and Uninstall ends by emptying the collection.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections.ObjectModel;

using Studio.Common;
using Studio.Logger;
using Studio.MsgBox;
using Studio.Data.Facade;
using Studio.Infrastructure;

namespace Studio.View.Library.Panel
{
    //################ PanelsManager class implementation ################

    public class PanelsManager : GenericModulesManager<IPanelViewModule, ModuleInfo>
    {
        //==== CLASS LEVEL DECLARATIONS ====

        private const string ConfigFileName = "studio_op.xml";
        /// <summary>
        /// Wildcard passed to Directory.GetFiles in OnRestoreDefaults to find further panel
        /// libraries beside the executable.
        /// </summary>
        private const string PanelsLibsPattern = "Studio.View.Panel.*.dll";

        //event triggered when you add or remove modules from this class
        public event EventHandler ModulesCollectionChanged;

        /// <summary>
        /// Raises ModulesCollectionChanged with empty arguments; with no subscribers the null check
        /// makes this a no-op.
        /// </summary>
        public void CollectionChanged()
        {
            if (ModulesCollectionChanged != null)
                ModulesCollectionChanged(this, EventArgs.Empty);
        }
        
        //==== SINGLETON MANAGEMENT ====
        
        public static PanelsManager Instance => GenericSingleton<PanelsManager>.Instance;
        
        //==== MANAGER DECLARATIONS ====
        
        //collezione degli oggetti manager
        public PanelModulesCollection Panels => mPanels;
        
        /// <summary>
        /// Filled by OnModuleInstanceCreated and keyed by each module's panel type name.
        /// </summary>
        private readonly PanelModulesCollection mPanels = new PanelModulesCollection();
        
        //==== INITIALIZATION & RELEASING METHODS ====
        
        //constructor
        public PanelsManager() : base()
        {
            // Hands the configuration file name to the base manager.
            ConfigurationFileName = ConfigFileName;
        }

        /// <summary>
        /// The finally keeps the base hook running even when Add throws, for example on a duplicate
        /// key, though that exception still propagates.
        /// </summary>
        protected override void OnModuleInstanceCreated(ModuleInfo info, IPanelViewModule obj)
        {
            try
            {
                Panels.Add(obj);
            }
            finally
            {
                base.OnModuleInstanceCreated(info, obj);
            }
        }

        protected override void OnRestoreDefaults()
        {
            // The two named libraries are added first with the flag true, while scanned libraries
            // get false.
            base.Add("Studio.View.Panel.Search.dll", true);
            base.Add("Studio.View.Panel.Startup.dll", true);

            try
            {
                string[] otherLibs = Directory.GetFiles(Application.StartupPath, PanelsLibsPattern);

                if (otherLibs != null)
                {
                    foreach (string lib in otherLibs)
                    {
                        if (ContainsModule(lib)) continue;

                        // A rooted path is registered by its bare file name, like the two defaults
                        // above.
                        if (Path.IsPathRooted(lib)) base.Add(Path.GetFileName(lib), false);
                        else base.Add(lib, false);
                    }
                }
            }
            finally
            {
                // The base defaults logic runs even if the folder scan throws.
                base.OnRestoreDefaults();
            }
        }
    }

    public sealed class PanelModulesCollection : KeyedCollection<string, IPanelViewModule>
    {
        /// <summary>
        /// The key is the full type name of the module's Panel, so two modules whose panels share a
        /// class get the same key and the second Add throws.
        /// </summary>
        protected override string GetKeyForItem(IPanelViewModule item)
        {
            return item.Panel.GetType().ToString();
        }

        public void InitializePanels()
        {
            // Locks the collection itself, so this loop does not overlap another of these locked
            // loops; a module that throws is logged and the rest still run.
            lock (this)
            {
                foreach (IPanelViewModule manager in this)
                {
                    try
                    {
                        manager.Initialize();
                    }
                    catch (Exception ex)
                    {
                        EventLogger.Instance.WriteException(ex);
                    }
                }
            }
        }

        public void InstallPanels()
        {
            lock (this)
            {
                foreach (IPanelViewModule manager in this)
                {
                    try
                    {
                        manager.Install();
                    }
                    catch (Exception ex)
                    {
                        EventLogger.Instance.WriteException(ex);
                    }
                }
            }
        }

        public void UninstallPanels()
        {
            lock (this)
            {
                foreach (IPanelViewModule manager in this)
                {
                    try
                    {
                        manager.Uninstall();
                    }
                    catch (Exception ex)
                    {
                        EventLogger.Instance.WriteException(ex);
                    }
                }

                // Runs after every module has been asked to uninstall, including any that threw,
                // leaving the collection empty.
                Clear();
            }
        }

        public void LoadPanels()
        {
            lock (this)
            {
                foreach (IPanelViewModule manager in this)
                {
                    try
                    {
                        manager.Load();
                    }
                    catch (Exception ex)
                    {
                        EventLogger.Instance.WriteException(ex);
                    }
                }
            }
        }
    }
}

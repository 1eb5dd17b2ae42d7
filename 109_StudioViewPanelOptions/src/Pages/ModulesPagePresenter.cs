/*
 * Forwards module-list edits, configuration loading and saving, and module install or uninstall to
 * the shared PanelsManager singleton. After restoring defaults or loading configuration, it asks
 * its view to redraw. Install and uninstall first get a module instance for the given ModuleInfo,
 * then report to the manager that the collection changed.
 */
using System.Collections.Generic;
using Studio.View.Library;
using Studio.Infrastructure;
using Studio.View.Library.Panel;

namespace Studio.View.Panel.Options.Pages
{
    class ModulesPagePresenter : GenericPresenter<IModulesPageView>
    {
        internal ModulesPagePresenter(IModulesPageView view)
            : base(view)
        { }

        #region - tools -
        /// <summary>
        /// Wraps the path and startup flag in a new ModuleInfo and hands it to the overload below.
        /// </summary>
        internal void AddModule(string path, bool load)
        {
            ModuleInfo info = new ModuleInfo();
            info.AssemblyFile = path;
            info.LoadAtStartup = load;

            AddModule(info);
        }
        internal void AddModule(ModuleInfo info)
        {
            PanelsManager.Instance.Add(info);
        }
        internal void DeleteModule(ModuleInfo info)
        {
            PanelsManager.Instance.Remove(info);
        }
        internal void RestoreDefaults()
        {
            PanelsManager.Instance.RestoreDefaults();
            // The view is refreshed here, but AddModule and DeleteModule leave refreshing to the
            // caller.
            ViewInstance.UpdateView();
        }

        internal void Load()
        {
            PanelsManager.Instance.LoadConfiguration();
            ViewInstance.UpdateView();
        }
        internal void Save()
        {
            PanelsManager.Instance.SaveConfiguration();
        }

        internal ModuleInfo[] GetModulesList()
        {
            return PanelsManager.Instance.GetModules();
        }

        /// <summary>
        /// Returns false when no instance exists; otherwise it runs Initialize, Install and Load in
        /// that order.
        /// </summary>
        internal bool InstallPanelModule(ModuleInfo info)
        {
            IPanelViewModule module;

            module = PanelsManager.Instance.GetModuleInstance(info);
            if (module == null)
                return false;

            module.Initialize();
            module.Install();
            module.Load();
            PanelsManager.Instance.CollectionChanged();

            return true;
        }

        internal bool UninstallPanelModule(ModuleInfo info)
        {
            IPanelViewModule module;

            module = PanelsManager.Instance.GetModuleInstance(info);
            if (module == null)
                return false;

            // The change is signalled only when Uninstall reports success.
            if (module.Uninstall())
            {
                PanelsManager.Instance.CollectionChanged();

                return true;
            }
            return false;
        }
        #endregion
    }
}

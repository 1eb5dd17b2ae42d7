/*
 * Registry of view modules keyed by runtime type name, with a shared instance from
 * GenericSingleton. Install and Uninstall walk every module, skip those already in the target
 * state and log each module's exception, so one failure doesn't stop the others. Uninstall then
 * empties the registry.
 */
using System;
using Studio.Common;
using System.Collections.ObjectModel;
using Studio.Infrastructure;
using Studio.Logger;

namespace Studio.View.Library.Classes
{
    public class ViewModulesCollection : KeyedCollection<string, IModule>
    {
        public static ViewModulesCollection Instance
        {
            get
            {
                return GenericSingleton<ViewModulesCollection>.Instance;
            }
        }

        public ViewModulesCollection()
            : base()
        {
        }

        /// <summary>
        /// The key is the full type name, so at most one module per concrete type; adding a second
        /// throws ArgumentException.
        /// </summary>
        protected override string GetKeyForItem(IModule item)
        {
            return item.GetType().ToString();
        }

        public void Install()
        {
            foreach (IModule mod in this)
            {
                try
                {
                    if (!mod.Installed)
                    {
                        mod.Install();
                    }
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                }
            }
        }
        
        public void Uninstall()
        {
            foreach (IModule mod in this)
            {
                try
                {
                    if (mod.Installed)
                    {
                        mod.Uninstall();
                    }
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                }
            }

            // Clearing runs even when some modules failed to uninstall, so they are dropped from
            // the registry anyway.
            Clear();
        }
    }
}

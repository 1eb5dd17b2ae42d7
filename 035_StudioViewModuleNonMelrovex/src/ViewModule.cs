/*
 * Installs this module by registering a NonMelrovexDeviceNodeHelper with the general view module,
 * so device nodes in the shared tree use its element and menu rules.
 */
using System;
using Studio.View.Library.Module;
using Studio.View.Library.Classes;
using Studio.Data.Model;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General;
using Studio.Infrastructure;

namespace Studio.View.Module.NonMelrovex
{
    public class ViewModule : AbstractViewModule
    {
        public override string Name
        {
            get { return "NonMelrovexViewModule"; }
        }

        protected override void OnInstall()
        {
            this.InstallNodeHelpers();
        }

        protected override void OnUninstall()
        {
            _ = this.Installed;
        }

        private void InstallNodeHelpers()
        {
            // The general module is found by its registered name; if it is absent or of another
            // type, no helper is added, so it must be installed before this module.
            if (ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule"))
            {
                General.ViewModule generalModule = ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] as General.ViewModule;
                if (generalModule != null)
                {
                    generalModule.NodeHelpers.Add(new NonMelrovexDeviceNodeHelper());
                }
            }
        }


        [CommandHandler("ChangeLanguage")]
        public void OnLanguageChange(object sender, EventArgs args)
        {
        }
    }
    
}

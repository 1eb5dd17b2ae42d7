using System;
using System.Windows.Forms;

using Studio.Infrastructure;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;

namespace Studio.View.Library.Module
{
	/// <summary>
	/// Description résumée de AbstractViewModule.
	/// </summary>
	public abstract class AbstractViewModule : IModule, IDisposable
    {
        /// <summary>
        /// Every install helper applies this font name and size to a shortcut before adding it, so
        /// module items match the host menus.
        /// </summary>
        protected const string mFontName = "Tahoma";
        protected const float mDefaultFontSize = 8.25F;
        protected const string mGeneralViewModuleName = "Studio.View.Module.General.ViewModule";
        #region IModule Members

        /// <summary>
        /// Nom du module.
        /// </summary>
        public abstract string Name
        {
            get;
        }

        /// <summary>
        /// Installe le module (comportements qui peuvent être surchargés au besoin).
        /// </summary>
        protected abstract void OnInstall();

        /// <summary>
        /// Désinstalle le module (comportements qui peuvent être surchargés au besoin).
        /// </summary>
        protected abstract void OnUninstall();


        /// <summary>
        /// These properties are filled by ServicesManager.InjectService at the start of Install,
        /// based on the type named in each attribute.
        /// </summary>
        [ServiceInjection(typeof(IApplicationController))]
        public IApplicationController ApplicationController { get; set; }
        [ServiceInjection(typeof(IFilesManager))]
        public IFilesManager FilesManager { get; set; }
        [ServiceInjection(typeof(IConnectionsManager))]
        public IConnectionsManager ConnectionsManager { get; set; }
        [ServiceInjection(typeof(IExtensionSiteManager))]
        public IExtensionSiteManager ExtenstionSites { get; set; }
        [ServiceInjection(typeof(IDataFacade))]
        public IDataFacade DataFacade { get; set; }


        /// <summary>
        /// Référence dur l'installation du module.
        /// </summary>
        public bool Installed
        {
            // Set to true only after OnInstall completes without throwing.
            get;
            private set;
        }

        /// <summary>
        /// Installe le module.
        /// </summary>
        /// <returns>Retourne true en cas de succès, false sinon.</returns>
        public bool Install()
        {
            try
            {
                // Services are injected before handlers are registered and before OnInstall,
                // because the shortcut helpers read ApplicationController and ExtenstionSites;
                // called earlier, they would find those properties still unset by injection.
                ServicesManager.InjectService(this);
                CommandManager.RegisterHandlers(this);
                OnInstall();
                Installed = true;
            }
            catch (Exception)
            {
                // Any exception from injection, handler registration or OnInstall ends up here.
                // Installed then keeps its previous value, and false is returned instead of the
                // exception.
                return false;
            }
            return true;
        }

        /// <summary>
        /// Désinstalle le module.
        /// </summary>
        /// <returns>Retourne toujours true.</returns>
        public bool Uninstall()
        {
            try
            {
                // OnUninstall runs while the module's command handlers are still registered.
                // Exceptions from either step are swallowed, so Uninstall always reports true.
                OnUninstall();
                CommandManager.UnregisterHandlers(this);
            }
            catch (Exception)
            {
            }
            finally
            {
                // Installed is reset even when OnUninstall or unregistering threw.
                Installed = false;
            }
            return true;
        }

        /// <summary>
        /// Intégration d'une sous-rubrique à la page d'acceuil d'étude.
        /// </summary>
        protected void InstallSubShortcutStartPage(ToolStripItem shortcut, string parentTsiName)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);
            
            //Ajoute au rubrique d'étude.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;
            // A missing extension site, or one that is not a MenuStrip, makes every helper a no-op
            // rather than an error.
            if (menu != null)
            {
                // Find with false searches only the menu's top-level items, and only the first
                // match is used. The key must be non-empty, or Find throws.
                ToolStripItem[] parentTsi = menu.Items.Find(parentTsiName, false);
                if (parentTsi != null && parentTsi.Length > 0)
                {
                    // A parent found by name that is not a ToolStripMenuItem is ignored, and the
                    // shortcut is silently not added.
                    ToolStripMenuItem parentTsmi = parentTsi[0] as ToolStripMenuItem;
                    if (parentTsmi != null)
                    {
                        parentTsmi.DropDownItems.Add(shortcut);
                    }
                }
            }
        }

        /// <summary>
        /// Intégration d'un raccourcie à partir d'un position.
        /// </summary>
        protected void InstallSubShortcutStartPage(ToolStripItem shortcut, string parentTsiName, int position)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(AbstractViewModule.mFontName, AbstractViewModule.mDefaultFontSize, shortcut);
            
            //Ajoute un raccourcie dans un menu de raccourcie à un position precise.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                ToolStripItem[] parentTsi = menu.Items.Find(parentTsiName, false);
                if (parentTsi != null && parentTsi.Length > 0)
                {
                    ToolStripMenuItem parentTsmi = parentTsi[0] as ToolStripMenuItem;
                    if (parentTsmi != null)
                    {
                        // Insert accepts an index equal to Count, so position Count still goes
                        // through Insert. With 3 items, position 3 inserts at the end, and
                        // position 7 falls through to Add.
                        if (position <= parentTsmi.DropDownItems.Count)//Ajouter à partir d'un position.
                            parentTsmi.DropDownItems.Insert(position, shortcut);
                        else//Ajout de last raccourcie;
                            parentTsmi.DropDownItems.Add(shortcut);
                    }
                }
            }
        }
        /// <summary>
        /// Intégration d'un raccourcie à l'espace de raccourcie derrière le related raccourcie.
        /// </summary>
        protected void InstallSubShortcutStartPage(ToolStripItem shortcut, string parentTsiName, string positionTsiName, int position)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(AbstractViewModule.mFontName, AbstractViewModule.mDefaultFontSize, shortcut);
            
            //Ajoute un raccourcie dans un menu de raccourcie à un position precise.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                ToolStripItem[] parentTsi = menu.Items.Find(parentTsiName, false);
                if (parentTsi != null && parentTsi.Length > 0)
                {
                    ToolStripMenuItem parentTsmi = parentTsi[0] as ToolStripMenuItem;
                    if (parentTsmi != null)
                    {
                        // An empty or null positionTsiName appends the shortcut at the end of the
                        // drop-down.
                        if (string.IsNullOrEmpty(positionTsiName))
                            parentTsmi.DropDownItems.Add(shortcut);
                        else
                        {
                            // Only direct children of the parent are searched. If the relative
                            // item is absent, the shortcut is appended.
                            ToolStripItem[] relativeTsi = parentTsmi.DropDownItems.Find(positionTsiName, false);
                            if (relativeTsi != null && relativeTsi.Length > 0)
                            {
                                int index = parentTsmi.DropDownItems.IndexOf(relativeTsi[0]);
                                // position is an offset from the related item, not an absolute
                                // index. With the related item at index 2, position 1 inserts at
                                // 3, directly after it, and position 0 inserts at 2, just before
                                // it.
                                parentTsmi.DropDownItems.Insert(index + position, shortcut);
                            }
                            else
                                parentTsmi.DropDownItems.Add(shortcut);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Supprimer le raccourcie à partir de la page d'acceuil de l'étude.
        /// </summary>
        protected void UninstallSubShortcutStartPage(ToolStripItem shortcut, string parentTsiName)
        {
            //Supprimer un raccourcie dans un menu de raccourcie.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                ToolStripItem[] parentTsi = menu.Items.Find(parentTsiName, false);
                if (parentTsi != null && parentTsi.Length > 0)
                {
                    ToolStripMenuItem parentTsmi = parentTsi[0] as ToolStripMenuItem;
                    if (parentTsmi != null)
                    {
                        // The Contains check makes removing a shortcut that was never added, or
                        // was already removed, do nothing.
                        if (parentTsmi.DropDownItems.Contains(shortcut))
                            parentTsmi.DropDownItems.Remove(shortcut);
                    }
                }
            }
        }

        /// <summary>
        /// Intégration d'un raccourcie à partir d'un position.
        /// </summary>
        protected void InstallMainShortcutStartPage(ToolStripItem shortcut, int position)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(AbstractViewModule.mFontName, AbstractViewModule.mDefaultFontSize, shortcut);
            
            //Ajoute un raccourcie dans un menu de raccourcie à un position precise.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;
            // There is no fallback to appending here. position must lie between 0 and the item
            // count, or Insert throws. Inside OnInstall, that throw makes Install return false.
            if (menu != null)
                menu.Items.Insert(position, shortcut);
        }

        /// <summary>
        /// Intégration d'un raccourcie à partir d'un position.
        /// </summary>
        protected void InstallMainShortcutStartPage(ToolStripItem shortcut, string relatedTSIName, int position)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);
            
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                // If relatedTSIName is not a top-level item, the shortcut is not added at all.
                // This differs from the sub-menu helpers, which append when the relative item is
                // missing.
                ToolStripItem[] relatedTsi = menu.Items.Find(relatedTSIName, false);
                if (relatedTsi != null && relatedTsi.Length > 0)
                {
                    // With AutoToolTip on, an item whose ToolTipText is empty shows its Text as a
                    // tooltip. Only image-only items keep that, since their text is not otherwise
                    // visible.
                    if (shortcut.DisplayStyle != ToolStripItemDisplayStyle.Image)
                        shortcut.AutoToolTip = false;

                    int index = menu.Items.IndexOf(relatedTsi[0]);
                    // position is an offset from the related item. If index + position reaches
                    // Count, the shortcut is appended, which puts it at the same place
                    // Insert(Count) would.
                    if (index + position < menu.Items.Count)
                        menu.Items.Insert(index + position, shortcut);
                    else
                        menu.Items.Add(shortcut);
                }
            }
        }

        /// <summary>
        /// Supprimer le raccourcie.
        /// </summary>
        protected void UninstallMainShortcutStartPage(ToolStripItem shortcut)
        {
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                // Removing a shortcut that is not on the menu does nothing, so repeated uninstall
                // calls are harmless.
                if (menu.Items.Contains(shortcut))
                    menu.Items.Remove(shortcut);
            }
        }

        /// <summary>
        /// Installation d'un raccourcie dans un menu StrudyItem.
        /// </summary>
        protected void InstallSubShortcut(ToolStripItem shortcut, string parentTsiName)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);
            
            //Ajoute un raccourcie dans un menu de raccourcie.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                ToolStripItem[] parentTsi = menu.Items.Find(parentTsiName, false);
                if (parentTsi != null && parentTsi.Length > 0)
                {
                    ToolStripMenuItem parentTsmi = parentTsi[0] as ToolStripMenuItem;
                    if (parentTsmi != null)
                    {
                        parentTsmi.DropDownItems.Add(shortcut);
                    }
                }
            }
        }

        /// <summary>
        /// Installation d'un raccourcie à partir d'un position.
        /// </summary>
        protected void InstallSubShortcut(ToolStripItem shortcut, string parentTsiName, int position)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);
            
            //Ajoute un raccourcie dans un menu de raccourcie à un position precise.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                ToolStripItem[] parentTsi = menu.Items.Find(parentTsiName, false);
                if (parentTsi != null && parentTsi.Length > 0)
                {
                    ToolStripMenuItem parentTsmi = parentTsi[0] as ToolStripMenuItem;
                    if (parentTsmi != null)
                    {
                        if (position <= parentTsmi.DropDownItems.Count)//Ajouter à partir d'un position précis.
                            parentTsmi.DropDownItems.Insert(position, shortcut);
                        else//Ajout de last raccourcie;
                            parentTsmi.DropDownItems.Add(shortcut);
                    }
                }
            }
        }

        /// <summary>
        /// Intégration d'un raccourcie à l'espace de raccourcie derrière le related raccourcie.
        /// </summary>
        protected void InstallSubShortcut(ToolStripItem shortcut, string parentTsiName, string positionTsiName, int position)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);
            
            //Ajoute un raccourcie dans un menu de raccourcie à un position precise.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                ToolStripItem[] parentTsi = menu.Items.Find(parentTsiName, false);
                if (parentTsi != null && parentTsi.Length > 0)
                {
                    ToolStripMenuItem parentTsmi = parentTsi[0] as ToolStripMenuItem;
                    if (parentTsmi != null)
                    {
                        if (string.IsNullOrEmpty(positionTsiName))
                            parentTsmi.DropDownItems.Add(shortcut);
                        else
                        {
                            ToolStripItem[] relativeTsi = parentTsmi.DropDownItems.Find(positionTsiName, false);
                            if (relativeTsi != null && relativeTsi.Length > 0)
                            {
                                int index = parentTsmi.DropDownItems.IndexOf(relativeTsi[0]);
                                parentTsmi.DropDownItems.Insert(index + position, shortcut);
                            }
                            else
                                parentTsmi.DropDownItems.Add(shortcut);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Supprimer le raccourcie.
        /// </summary>
        protected void UninstallSubShortcut(ToolStripItem shortcut, string parentTsiName)
        {
            //Supprimer un raccourcie dans un menu de raccourcie.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                ToolStripItem[] parentTsi = menu.Items.Find(parentTsiName, false);
                if (parentTsi != null && parentTsi.Length > 0)
                {
                    ToolStripMenuItem parentTsmi = parentTsi[0] as ToolStripMenuItem;
                    if (parentTsmi != null)
                    {
                        if (parentTsmi.DropDownItems.Contains(shortcut))
                            parentTsmi.DropDownItems.Remove(shortcut);
                    }
                }
            }
        }

        /// <summary>
        /// Installation d'un raccourcie en rubrique principale.
        /// </summary>
        protected void InstallMainShortcut(ToolStripItem shortcut, int position)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);
            
            //Ajoute un raccourcie dans un menu de raccourcie à un position precise.
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;
            // As in the start page version, position must lie between 0 and the item count, or the
            // exception propagates.
            if (menu != null)
                menu.Items.Insert(position, shortcut);
        }

        protected void InstallMainShortcut(ToolStripItem shortcut, string relatedTSIName, int position)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);
            
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                // As in the start page version, nothing is added when the related item is not
                // found.
                ToolStripItem[] relatedTsi = menu.Items.Find(relatedTSIName, false);
                if (relatedTsi != null && relatedTsi.Length > 0)
                {
                    if (shortcut.DisplayStyle != ToolStripItemDisplayStyle.Image)
                        shortcut.AutoToolTip = false;

                    int index = menu.Items.IndexOf(relatedTsi[0]);
                    if (index + position < menu.Items.Count)
                        menu.Items.Insert(index + position, shortcut);
                    else
                        menu.Items.Add(shortcut);
                }
            }
        }

        protected void UninstallMainShortcut(ToolStripItem shortcut)
        {
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                if (menu.Items.Contains(shortcut))
                    menu.Items.Remove(shortcut);
            }
        }

        /// <summary>
        /// Intégration d'un raccourcie à côté d'un séparateur dans le toolbar.
        /// </summary>
        protected void InstallMainShortcut(ToolStripItem shortcut, string toolstripSeparatorName)
        {
            //Applique la police Tahoma + taille:8.25f.
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);
            
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                ToolStripItem[] relatedTsi = menu.Items.Find(toolstripSeparatorName, false);
                // If the named separator is not found, the shortcut is not added.
                if (relatedTsi != null && relatedTsi.Length > 0)
                {
                    if (shortcut.DisplayStyle != ToolStripItemDisplayStyle.Image)
                        shortcut.AutoToolTip = false;

                    int index = menu.Items.IndexOf(relatedTsi[0]);
                    // The shortcut goes immediately after the named item. If that item is last,
                    // index + 1 equals Count, which Insert accepts as appending.
                    menu.Items.Insert(index + 1, shortcut);
                }
            }
        }

        protected void UninstallToolbarShortcut(ToolStripItem shortcut)
        {
            MenuStrip menu = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;
            if (menu != null)
            {
                if (menu.Items.Contains(shortcut))
                    menu.Items.Remove(shortcut);
            }
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Dispose pattern.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // Dispose(true) has already run, so the finalizer is suppressed to keep Dispose(false)
            // from running again.
            GC.SuppressFinalize(this);
        }

		/// <summary>
		/// The finalizer passes false, so an override must not touch other managed objects on that
		/// path.
		/// </summary>
		~AbstractViewModule()
		{
			Dispose(false);
		}

		/// <summary>
		/// The base class holds nothing to release. Subclasses override this and should also call
		/// the base.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{}

		#endregion
	}
}

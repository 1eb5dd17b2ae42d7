/*
 * Fills the Tools dropdown of two menu strips, the main menu and the start-page menu, with one
 * item per external file editor held by FilesManager. This happens once FilesManager raises
 * Initialized. Each Initialized handler looks up its menu strip in ExtenstionSites and moves to
 * the UI thread when needed. It then calls a public install method, which finds the top-level item
 * "mToolsTSMI" and rebuilds its dropdown under a lock that both menus share. Clicking an item
 * reads the editor back from its Tag and launches it.
 */
using Studio.View.Library;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers.EProWorkers;

namespace Studio.View.Panel.Options.Pages
{
    class EditorsOptionsPagePresenter : GenericPresenter<IView>
    {
        private const string mFontName = "Tahoma";

        private const float mDefaultFontSize = 8.25f;

        /// <summary>
        /// One lock object for the whole type, so the two install methods never rebuild menus at
        /// the same time.
        /// </summary>
        private readonly object classLock = typeof(EditorsOptionsPagePresenter);

        public EditorsOptionsPagePresenter(IView view)
            : base(view)
        {
            // Both handlers listen to the same event; each one fills a different menu strip.
            FilesManager.Initialized += OnFilesManagerInit;

            FilesManager.Initialized += OnFilesManagerInitStartPage;
        }

        private void OnFilesManagerInitStartPage(object sender, EventArgs e)
        {
            MenuStrip mainMS = this.ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;

            if (mainMS == null)
            {
                return;
            }

            // Initialized may be raised off the UI thread, and menu items must be changed on the
            // thread that owns the control. Invoke runs the install there and waits for it to
            // finish.
            if (mainMS.InvokeRequired)
            {
                mainMS.Invoke(new MethodInvoker(InstallToolsShortcutsStartPage));

                return;
            }

            InstallToolsShortcutsStartPage();
        }

        private void OnFilesManagerInit(object sender, EventArgs e)
        {
            MenuStrip mainMS = this.ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

            if (mainMS == null)
            {
                return;
            }

            if (mainMS.InvokeRequired)
            {
                mainMS.Invoke(new MethodInvoker(InstallToolsShortcuts));

                return;
            }

            InstallToolsShortcuts();
        }

        /// <summary>
        /// Устанавливает в горизонтальное меню ярлыки родных утилит для редактирования файлов
        /// </summary>
        public void InstallToolsShortcutsStartPage()
        {
            lock (classLock)
            {
                MenuStrip mainMS = this.ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;

                if (mainMS == null)
                {
                    return;
                }

                // Only top-level items are searched (searchAllChildren is false), so the Tools
                // menu must sit directly on the strip.
                ToolStripItem[] toolsMI = mainMS.Items.Find("mToolsTSMI", false);
                if (toolsMI == null || toolsMI.Length == 0)
                {
                    return;
                }

                ToolStripMenuItem toolsMenuItem = toolsMI[0] as ToolStripMenuItem;
                if (toolsMenuItem == null)
                {
                    return;
                }

                InstallToolsShortcutsToMenu(toolsMenuItem);
            }
        }

        /// <summary>
        /// Устанавливает в горизонтальное меню ярлыки родных утилит для редактирования файлов
        /// </summary>
        public void InstallToolsShortcuts()
        {
            lock (classLock)
            {
                MenuStrip mainMS = this.ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

                if (mainMS == null)
                {
                    return;
                }

                ToolStripItem[] toolsMI = mainMS.Items.Find("mToolsTSMI", false);
                if (toolsMI == null || toolsMI.Length == 0)
                {
                    return;
                }

                ToolStripMenuItem toolsMenuItem = toolsMI[0] as ToolStripMenuItem;
                if (toolsMenuItem == null)
                {
                    return;
                }

                InstallToolsShortcutsToMenu(toolsMenuItem);
            }
        }

        private void InstallToolsShortcutsToMenu(ToolStripMenuItem menu)
        {
            // Clearing first keeps repeated calls from adding duplicate items. The dropdown is
            // also left empty when FilesManager or its editor list is null.
            menu.DropDownItems.Clear();

            if (FilesManager == null || FilesManager.Editors == null)
            {
                return;
            }

            var editors = FilesManager.Editors.OfType<FileExternalEditor>();

            // Nonzero groups come first in ascending order; group 0 is skipped here and appended
            // after all of them.
            foreach (int group in editors.Select(x => x.GroupId).Distinct().OrderBy(i => i))
            {
                if (group != 0)
                {
                    int insertedToMenuEditors = 0;

                    // Only editors that are both IsFaultless and AddShortcut are shown, sorted by
                    // Order within their group.
                    foreach (var extEditor in editors.Where(ext => ext.GroupId == group && ext.IsFaultless && ext.AddShortcut).OrderBy(ed => ed.Order))
                    {
                        AddEditorToMenu(extEditor, menu);

                        insertedToMenuEditors++;
                    }

                    // Example with groups {0,1,2}: group 1 gets a separator if it added items.
                    // Group 2 is the last group, so it gets one only when some group-0 editors
                    // qualify, and then even if group 2 added nothing.
                    if (insertedToMenuEditors > 0 && group != editors.Select(x => x.GroupId).Distinct().OrderBy(i => i).Last()
                        || group == editors.Select(x => x.GroupId).Distinct().OrderBy(i => i).Last()
                            && editors.Where(ext => ext.GroupId == 0 && ext.IsFaultless && ext.AddShortcut).Count() > 0)
                    {
                        menu.DropDownItems.Add(new ToolStripSeparator());
                    }
                }
            }

            // Group-0 editors go at the end in list order, with no Order sort.
            var defaultEditorsGroup = editors.Where(ext => ext.GroupId == 0 && ext.IsFaultless && ext.AddShortcut);

            foreach (var extEditor in defaultEditorsGroup)
            {
                AddEditorToMenu(extEditor, menu);
            }
        }

        private void AddEditorToMenu(FileExternalEditor editor, ToolStripMenuItem menu)
        {
            string name = PrepareShortcutName(editor.Name);
            ToolStripMenuItem toolStripBtn = new ToolStripMenuItem();
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, toolStripBtn);
            toolStripBtn.Name = name;
            toolStripBtn.AutoSize = true;
            // A single "&" marks a mnemonic in WinForms menu text, so it is doubled to show it
            // literally.
            toolStripBtn.Text = editor.Name.Replace("&", "&&");
            // The Tag carries the editor to OnLaunchExtEditor.
            toolStripBtn.Tag = editor;
            toolStripBtn.Click += this.OnLaunchExtEditor;
            menu.DropDownItems.Add(toolStripBtn);
        }

        /// <summary>
        /// For example, "Foo" becomes "mToolStripButtonExtEditorFoo".
        /// </summary>
        private string PrepareShortcutName(string editorName)
        {
            return string.Format("mToolStripButtonExtEditor{0}", editorName);
        }

        public void OnLaunchExtEditor(object sender, EventArgs e)
        {
            ToolStripMenuItem menu = sender as ToolStripMenuItem;

            if (menu == null)
            {
                return;
            }

            FileExternalEditor editor = menu.Tag as FileExternalEditor;

            if (editor == null)
            {
                return;
            }

            // The editor with this IDName is started through EProLauncher, and only when
            // IsEProInstalled is true; every other editor goes through FilesManager.
            if (editor.IDName == "Id_VelraBex")
            {
                EProLauncher eproLauncher = new EProLauncher(FilesManager);

                if (eproLauncher.IsEProInstalled)
                {
                    eproLauncher.Launch((List<string>)null);

                }
            }
            else
            {
                FilesManager.LaunchExternalEditor(editor, "");
            }
        }
    }
}

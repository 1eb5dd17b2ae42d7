/*
 * Extends the editable node helper with toolbar and menu entries for adding a user data folder and
 * adding an existing file, plus a menu item for importing system elements. The build overrides
 * place their own items before calling the base build, so these entries come ahead of the
 * rename/delete/cut/copy group. The selection handler lets the base handler run first and then
 * sets only the items declared here, based on whether the element is accessible, whether the node
 * is a user data folder, and whether the element sits under a template device. The import item is
 * created in the constructor and the rest in the build methods. Dispose unbinds each item from its
 * command before disposing it, then calls the base.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Xml.XPath;

using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Facade;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.Security;
using Studio.View.Module.General.Dialogs;
using Studio.View.Module.General.Properties;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Classe abstract pour les helpers de noeuds editables et devant supporter l'ajout de dossier utilisateur.
    /// </summary>
    public abstract class AbstractEditableNodeWithUserDataFolderHelper : AbstractEditableNodeHelper
    {
        #region Members

        // Contextual menu items
        protected ToolStripMenuItem mAddUserDataFolderTSMI, mAddExistingFileTSMI;
        /// <summary>
        /// Menu divider placed after the add-folder and add-file entries; it is shown while either
        /// of them is shown.
        /// </summary>
        protected ToolStripSeparator mAddUserDataFolderMenuTSS;
        protected ToolStripMenuItem mImportSystemElementsTSMI;
        protected ToolStripSeparator mImportSystemElementsTSS;

        // Toolbars buttons
        protected ToolStripButton mAddUserDataFolderTSB, mAddExistingFileTSB;
        /// <summary>
        /// Toolbar divider; its visibility is computed from the two toolbar buttons, not from the
        /// menu items.
        /// </summary>
        protected ToolStripSeparator mAddUserDataFolderToolbarTSS;

        /// <summary>
        /// Création de l'objet ImportSystemElements du menu contextuel.
        /// </summary>
        protected AbstractEditableNodeWithUserDataFolderHelper() : base()
        {
            // Contextual menu items

            this.mImportSystemElementsTSMI = new ToolStripMenuItem();
            this.mImportSystemElementsTSS = new ToolStripSeparator();
        }

        #endregion


        #region Methods

        #region Graphical interface

        /// <summary>
        /// Apres avoir sélectionné un noeud, on génère les boutons de la barre d'outils.
        /// </summary>
        protected override void BuildToolBar()
        {
            // Because these buttons are appended before base.BuildToolBar runs, they sit to the
            // left of the base class's rename, delete, cut and copy buttons.
            mAddUserDataFolderTSB = new ToolStripButton();
            mAddExistingFileTSB = new ToolStripButton();

            mAddUserDataFolderToolbarTSS = new ToolStripSeparator();

            // Strip order for this class: add folder, add existing file, divider.
            NodeToolStrip.Items.AddRange(new ToolStripItem[] {
              mAddUserDataFolderTSB, mAddExistingFileTSB, mAddUserDataFolderToolbarTSS});


            // Add user Data Folder button
            this.mAddUserDataFolderTSB.Name = "mAddUserDataFolderTSB";
            this.mAddUserDataFolderTSB.Text = LanguageResources.GetString("AddNewUserDataFolder");
            this.mAddUserDataFolderTSB.Image = Resources.NewUDFHS;
            this.mAddUserDataFolderTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Add existing File   
            this.mAddExistingFileTSB.Name = "mAddExistingFileTSB";
            // At build time this caption has no trailing "..."; OnChangeLanguage later sets it in
            // the "{0}..." form that the menu item uses.
            this.mAddExistingFileTSB.Text = LanguageResources.GetString("ExistingFile");
            this.mAddExistingFileTSB.Image = Resources.MoveToFolderHS;
            this.mAddExistingFileTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            

            // Commands
            CommandManager.GetCommand("NodeAddUserDataFolder").InvokerAdd(mAddUserDataFolderTSB);
            CommandManager.GetCommand("NodeAddExistingFile").InvokerAdd(mAddExistingFileTSB);

            base.BuildToolBar();
        }

        /// <summary>
        /// Apres avoir sélectionner un noeud, on genere son menu contextuel.
        /// </summary>
        protected override void BulidContextMenu()
        {
            // Only the add items and their divider are created here; the import item already
            // exists from the constructor.
            mAddUserDataFolderTSMI = new ToolStripMenuItem();
            mAddExistingFileTSMI = new ToolStripMenuItem();
            mAddUserDataFolderMenuTSS = new ToolStripSeparator();

            // These three items are appended before the base build appends the
            // rename/delete/cut/copy group.
            NodeContextMenu.Items.AddRange(new ToolStripItem[] {
              mAddUserDataFolderTSMI, mAddExistingFileTSMI, mAddUserDataFolderMenuTSS});

            //Add User Data Folder
            this.mAddUserDataFolderTSMI.Image = Resources.NewUDFHS;
            this.mAddUserDataFolderTSMI.Name = "mAddUserDataFolderTSMI";
            this.mAddUserDataFolderTSMI.Text = LanguageResources.GetString("AddNewUserDataFolder");

            //Add Existing File
            this.mAddExistingFileTSMI.Image = Resources.MoveToFolderHS;
            this.mAddExistingFileTSMI.Name = "mAddExistingFileTSMI";
            this.mAddExistingFileTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ExistingFile"));

            //Add import system elements
            this.mImportSystemElementsTSMI.Image = Resources.MoveToFolderHS;
            this.mImportSystemElementsTSMI.Name = "mImportSystemElementsTSMI";
            this.mImportSystemElementsTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ImportSystemElements"));

            CommandManager.GetCommand("NodeAddUserDataFolder").InvokerAdd(mAddUserDataFolderTSMI);
            CommandManager.GetCommand("NodeAddExistingFile").InvokerAdd(mAddExistingFileTSMI);
            CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerAdd(mImportSystemElementsTSMI);

            base.BulidContextMenu();
        }


        /// <summary>
        /// Handle for proxy selection
        /// </summary>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // The base handler sets the rename/delete/cut/copy items first; this override then
            // touches only the items declared in this class.
            base.OnSelectionChanged(proxy);

            if (proxy != null)
            {
                if (IsCompatible(proxy.Data))
                {
                    // These entries depend on IsElementAccessible, not on the editability test the
                    // base handler uses.
                    bool readable = Tools.IsElementAccessible(proxy.Data);
                    bool isUserDataFolder = proxy is UserDataFolderProxy;

                    // Enable/disable buttons
                    //-----------------------
                    mAddExistingFileTSMI.Available = readable & isUserDataFolder;
                    mAddExistingFileTSB.Available = readable & isUserDataFolder;

                    // Add-folder is shown only when the node is not itself a user data folder,
                    // IsExistsUserDataFolder returns false, and the element is outside any
                    // template device; the && chain stops at the first failing test. The toolbar
                    // button copies the menu result.
                    mAddUserDataFolderTSMI.Available = !isUserDataFolder && !IsExistsUserDataFolder(proxy.Data) && !IsPartOfTemplateDevice(proxy.Data);
                    mAddUserDataFolderTSB.Available = this.mAddUserDataFolderTSMI.Available;

                    // Separator
                    mAddUserDataFolderMenuTSS.Available = this.mAddUserDataFolderTSMI.Available || this.mAddExistingFileTSMI.Available;
                    mAddUserDataFolderToolbarTSS.Available = this.mAddUserDataFolderTSB.Available || this.mAddExistingFileTSB.Available;

                    // Import system elements
                    this.mImportSystemElementsTSMI.Available = readable;
                }
            }
        }

        /// <summary>
        /// Finds the owning device: the element itself when it is a DataDevice, otherwise its first
        /// ancestor of that type. The result is false when there is no such device, otherwise the
        /// device's IsTemplate flag; for example, a node under a device with IsTemplate true
        /// returns true, which hides add-folder.
        /// </summary>
        protected bool IsPartOfTemplateDevice(IElement element)
        {
            DataDevice dataDevice = (element is DataDevice) ? element as DataDevice : element.GetFirstParentByType<DataDevice>();
            return (dataDevice == null) ? false : dataDevice.IsTemplate;
        }

        /// <summary>
        /// Ajoute le texte du controle
        /// </summary>
        protected override void OnChangeLanguage()
        {
            // The finally block makes the base language handler run even if one of these items is
            // still null because the build methods have not run.
            try
            {
                // Toolbar buttons
                // add user data folder
                this.mAddUserDataFolderTSB.Text = LanguageResources.GetString("AddNewUserDataFolder");

                // Add  Existing File
                this.mAddExistingFileTSB.Text = string.Format("{0}...", LanguageResources.GetString("ExistingFile"));

                // add user data folder
                this.mAddUserDataFolderTSMI.Text = LanguageResources.GetString("AddNewUserDataFolder");

                // Add  Existing File
                this.mAddExistingFileTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ExistingFile"));

                // Add import system elements
                this.mImportSystemElementsTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ImportSystemElements"));
            }
            finally
            {
                base.OnChangeLanguage();
            }
        }

        /// <summary>
        /// Libere la mémoire utilisée par le Helper
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            try
            {
                // Items are released only when disposing is true.
                if (disposing)
                {
                    // Toolbar buttons
                    if (mAddUserDataFolderTSB != null)
                    {
                        // Unbinding mirrors the InvokerAdd in BuildToolBar, and nulling the field
                        // makes a repeated Dispose skip this block.
                        CommandManager.GetCommand("NodeAddUserDataFolder").InvokerRemove(mAddUserDataFolderTSB);
                        this.mAddUserDataFolderTSB.Dispose();
                        this.mAddUserDataFolderTSB = null;
                    }

                    // Contextual menu items
                    if (mAddUserDataFolderTSMI != null)
                    {
                        CommandManager.GetCommand("NodeAddUserDataFolder").InvokerRemove(mAddUserDataFolderTSMI);
                        this.mAddUserDataFolderTSMI.Dispose();
                        this.mAddUserDataFolderTSMI = null;
                    }

                    // Toolbar buttons
                    if (mAddExistingFileTSB != null)
                    {
                        CommandManager.GetCommand("NodeAddExistingFile").InvokerRemove(mAddExistingFileTSB);
                        this.mAddExistingFileTSB.Dispose();
                        this.mAddExistingFileTSB = null;
                    }


                    // Contextual menu items
                    if (mAddExistingFileTSMI != null)
                    {
                        CommandManager.GetCommand("NodeAddExistingFile").InvokerRemove(mAddExistingFileTSMI);
                        this.mAddExistingFileTSMI.Dispose();
                        this.mAddExistingFileTSMI = null;
                    }

                    // Contextual menu items
                    if (mImportSystemElementsTSMI != null)
                    {
                        // Because the import item is created in the constructor, it is non-null
                        // here until it is first disposed, even if the build methods never ran.
                        CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerRemove(mImportSystemElementsTSMI);
                        this.mImportSystemElementsTSMI.Dispose();
                        this.mImportSystemElementsTSMI = null;
                    }
                }
            }
            finally
            {
                // The base disposal runs last and inside finally, so the inherited items are
                // released even if this part throws.
                base.Dispose(disposing);
            }
        }

        #endregion

        #endregion
    }
}

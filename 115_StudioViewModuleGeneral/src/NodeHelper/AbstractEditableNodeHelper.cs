/*
 * Adds rename, delete, cut, copy and copy-as-template entries to a node's toolbar and context
 * menu, and keeps their visibility and captions in step with the selected element and the current
 * language. BuildToolBar and BulidContextMenu create the items, bind each one to a named command
 * through CommandManager, and then call the base build. OnSelectionChanged hides the entries the
 * selected element does not allow, and OnChangeLanguage reloads every caption. Dispose detaches
 * each item from its command before disposing it. Both build methods must run before the selection
 * and language handlers, because those handlers use the item fields without null checks.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;
using System.Xml.XPath;

using Melrovex;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Security;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.Security;
using Studio.View.Library;
using Studio.View.Module.General.Dialogs;
using Studio.View.Module.General.Properties;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Classe abstract pour les helpers de noeuds editables.
    /// </summary>
    public abstract class AbstractEditableNodeHelper : AbstractNodeHelper
    {
        // Contextual menu items
        protected ToolStripMenuItem mEditTSMI, mDeleteTSMI, mCutTSMI, mCopyTSMI, mCopyAsTemplateTSMI;
        /// <summary>
        /// Menu divider between the rename/delete group and the cut/copy group; OnSelectionChanged
        /// shows it only when at least one item from each group is shown.
        /// </summary>
        protected ToolStripSeparator mEDCSeparatorTSMI;

        // Toolbars buttons
        protected ToolStripButton mEditTSB, mDeleteTSB, mCutTSB, mCopyTSB;
        /// <summary>
        /// Toolbar divider, which takes the same visibility as the menu divider; its value is
        /// computed from the menu items only.
        /// </summary>
        protected ToolStripSeparator mEDCSeparatorTSB;


        /// <summary>
        /// Apres avoir sélectionné un noeud, on génère les boutons de la barre d'outils.
        /// </summary>
        protected override void BuildToolBar()
        {
            // New buttons are created on each build, and AddRange appends them, so buttons a
            // derived override adds before calling this base method appear to the left of these.
            mEditTSB = new ToolStripButton();
            mDeleteTSB = new ToolStripButton();
            mCutTSB = new ToolStripButton();
            mCopyTSB = new ToolStripButton();
            mEDCSeparatorTSB = new ToolStripSeparator();

            // The array order sets the on-screen order: rename, delete, divider, cut, copy.
            NodeToolStrip.Items.AddRange(new ToolStripItem[] {
              mEditTSB, mDeleteTSB, mEDCSeparatorTSB, mCutTSB, mCopyTSB });

            // Rename node
            this.mEditTSB.Name = "mEditTSB";
            // The button shows only its image, so this text is what the default automatic tooltip
            // of a ToolStripButton displays.
            this.mEditTSB.Text = LanguageResources.GetString("Rename");
            this.mEditTSB.Image = Resources.RenameFolderHS;
            this.mEditTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Delete Node
            this.mDeleteTSB.Name = "mDeleteTSB";
            this.mDeleteTSB.Text = LanguageResources.GetString("Delete");
            this.mDeleteTSB.Image = Resources.DeleteHS;
            this.mDeleteTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Cut Node
            this.mCutTSB.Name = "mCutTSB";
            this.mCutTSB.Text = LanguageResources.GetString("Cut");
            this.mCutTSB.Image = Resources.CutHS;
            // Black pixels of the bitmap are drawn as transparent.
            this.mCutTSB.ImageTransparentColor = Color.Black;
            this.mCutTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Copy Node
            this.mCopyTSB.Name = "mCopyTSB";
            this.mCopyTSB.Text = LanguageResources.GetString("Copy");
            this.mCopyTSB.Image = Resources.CopyHS;
            this.mCopyTSB.ImageTransparentColor = Color.Black;
            this.mCopyTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Each button is bound to a command by its string name, and Dispose calls
            // InvokerRemove for the same four command and button pairs.
            CommandManager.GetCommand("NodeDelete").InvokerAdd(mDeleteTSB);
            CommandManager.GetCommand("NodeModify").InvokerAdd(mEditTSB);
            CommandManager.GetCommand("CopyElement").InvokerAdd(mCopyTSB);
            CommandManager.GetCommand("CutElement").InvokerAdd(mCutTSB);

            // The base build runs last, after this class's buttons are already on the strip.
            base.BuildToolBar();
        }

        /// <summary>
        /// Apres avoir sélectionner un noeud, on genere son menu contextuel.
        /// </summary>
        protected override void BulidContextMenu()
        {
            // Copy-as-template exists only as a menu item; it has no toolbar counterpart.
            mDeleteTSMI = new ToolStripMenuItem();
            mEditTSMI = new ToolStripMenuItem();
            mCutTSMI = new ToolStripMenuItem();
            mCopyTSMI = new ToolStripMenuItem();
            mCopyAsTemplateTSMI = new ToolStripMenuItem();
            mEDCSeparatorTSMI = new ToolStripSeparator();


            // Menu order: rename, delete, divider, cut, copy, copy as template.
            NodeContextMenu.Items.AddRange(new ToolStripItem[] {
              mEditTSMI, mDeleteTSMI, mEDCSeparatorTSMI, mCutTSMI, mCopyTSMI, mCopyAsTemplateTSMI});

            //Delete Element
            this.mDeleteTSMI.Image = Resources.DeleteHS;
            this.mDeleteTSMI.Name = "mDeleteTSMI";
            this.mDeleteTSMI.Text = LanguageResources.GetString("Delete");

            //Rename Element
            this.mEditTSMI.Image = Resources.RenameFolderHS;
            // The control Name is "mRenameTSMI" while the field is mEditTSMI, so a lookup by name
            // must use the string.
            this.mEditTSMI.Name = "mRenameTSMI";
            this.mEditTSMI.Text = LanguageResources.GetString("Rename");

            //Cut Element
            this.mCutTSMI.Image = Resources.CutHS;
            this.mCutTSMI.Name = "mCutTSMI";
            this.mCutTSMI.Text = LanguageResources.GetString("Cut");
            
            //Copy Element
            this.mCopyTSMI.Image = Resources.CopyHS;
            this.mCopyTSMI.Name = "mCopyTSMI";
            this.mCopyTSMI.Text = LanguageResources.GetString("Copy");

            // Copy as template
            this.mCopyAsTemplateTSMI.Image = Resources.CopyHS;
            this.mCopyAsTemplateTSMI.Name = "mCopyAsTemplateTSMI";
            this.mCopyAsTemplateTSMI.Text = LanguageResources.GetString("CopyAsTemplate");


            // Five bindings are made here, one more than on the toolbar, because CopyAsTemplate
            // exists only in the menu.
            CommandManager.GetCommand("NodeDelete").InvokerAdd(mDeleteTSMI);
            CommandManager.GetCommand("NodeModify").InvokerAdd(mEditTSMI);
            CommandManager.GetCommand("CopyElement").InvokerAdd(mCopyTSMI);
            CommandManager.GetCommand("CopyAsTemplate").InvokerAdd(mCopyAsTemplateTSMI);
            CommandManager.GetCommand("CutElement").InvokerAdd(mCutTSMI);

            base.BulidContextMenu();
        }

        /// <summary>
        /// Ajoute le texte du controle
        /// </summary>
        protected override void OnChangeLanguage()
        {
            // The finally block makes base.OnChangeLanguage run even if an assignment throws, for
            // example when this handler is called before the build methods have created the items;
            // the exception still propagates after the base call.
            try
            {
                // Contextual menu items
                this.mDeleteTSMI.Text = LanguageResources.GetString("Delete");
                this.mEditTSMI.Text = LanguageResources.GetString("Rename");
                this.mCopyTSMI.Text = LanguageResources.GetString("Copy");
                this.mCutTSMI.Text = LanguageResources.GetString("Cut");

                // Toolbars buttons
                this.mDeleteTSB.Text = LanguageResources.GetString("Delete");
                this.mEditTSB.Text = LanguageResources.GetString("Rename");
                this.mCopyTSB.Text = LanguageResources.GetString("Copy");
                // The copy-as-template menu item is refreshed here among the toolbar lines, so all
                // nine captioned items from the two build methods get their text reloaded.
                this.mCopyAsTemplateTSMI.Text = LanguageResources.GetString("CopyAsTemplate");
                this.mCutTSB.Text = LanguageResources.GetString("Cut");
            }
            finally
            {
                base.OnChangeLanguage();
            }
        }

        /// <summary>
        /// Handle for proxy selection
        /// </summary>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // The base handler runs first, so the assignments below override it for these items,
            // and a derived override that calls this method first can still adjust them
            // afterwards.
            base.OnSelectionChanged(proxy);

            // For a null proxy, or an element that IsCompatible rejects, every item keeps the
            // visibility left by the previous selection.
            if (proxy != null)
            {
                if (IsCompatible(proxy.Data))
                {
                    // The as-cast passes null to Contains for a proxy that is not an IFileProxy;
                    // an element in the open-files list blocks rename, cut and delete.
                    bool isOpenFile = FilesManager.OpenFiles.Contains(proxy as IFileProxy);
                    // Despite its name, readable holds the result of IsElementEditable.
                    bool readable = Tools.IsElementEditable(proxy.Data);

                    // Enable/disable buttons
                    mEditTSMI.Available = readable && (!isOpenFile);
                    mCutTSMI.Available = readable && (!isOpenFile);
                    mEditTSB.Available = readable && (!isOpenFile);
                    mCutTSB.Available = readable && (!isOpenFile);
                    // Delete also asks IsElementRemovable, but only for editable elements; a
                    // non-editable element has readable false, so both delete items are hidden.
                    // The copy items are never changed by this handler.
                    if (readable)
                    {
                        bool removable = Tools.IsElementRemovable(proxy.Data);

                        mDeleteTSMI.Available = removable && (!isOpenFile);
                        mDeleteTSB.Available = removable && (!isOpenFile);                        
                    }
                    else
                    {
                        mDeleteTSMI.Available = readable && (!isOpenFile);
                        mDeleteTSB.Available = readable && (!isOpenFile);
                    }
                        
                    // Owner is null for an item that has not been placed on any strip, so such an
                    // item does not count toward the divider even when Available is true.
                    bool editAvailable = this.mEditTSMI.Owner != null && this.mEditTSMI.Available;
                    bool deleteAvailable = this.mDeleteTSMI.Owner != null && this.mDeleteTSMI.Available;
                    bool cutAvailable = this.mCutTSMI.Owner != null && this.mCutTSMI.Available;
                    bool copyAvailable = this.mCopyTSMI.Owner != null && this.mCopyTSMI.Available;

                    // Example: rename shown, delete hidden, cut hidden, copy shown gives
                    // (true|false)&&(false|true) = true; if cut and copy are both hidden, the
                    // result is false and no divider trails the group.
                    bool availableSeparator = (editAvailable | deleteAvailable) && (cutAvailable | copyAvailable);

                    this.mEDCSeparatorTSMI.Available = availableSeparator;
                    this.mEDCSeparatorTSB.Available = availableSeparator;

                    // Copy-as-template is hidden for every compatible selection here; a derived
                    // override that runs after this one can make it available again.
                    mCopyAsTemplateTSMI.Available = false;
                }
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
                // Managed items are released only when disposing is true; otherwise control passes
                // straight to the base call.
                if (disposing)
                {
                    // Toolbar buttons
                    if (mDeleteTSB != null)
                    {
                        // Unbinding from the command mirrors the InvokerAdd in the build methods;
                        // setting the field to null makes a second Dispose, or a Dispose before
                        // any build, skip this block.
                        CommandManager.GetCommand("NodeDelete").InvokerRemove(mDeleteTSB);
                        this.mDeleteTSB.Dispose();
                        this.mDeleteTSB = null;
                    }
                    if (mEditTSB != null)
                    {
                        CommandManager.GetCommand("NodeModify").InvokerRemove(mEditTSB);
                        mEditTSB.Dispose();
                        mEditTSB = null;
                    }
                    if (mCopyTSB != null)
                    {
                        CommandManager.GetCommand("CopyElement").InvokerRemove(mCopyTSB);
                        mCopyTSB.Dispose();
                        mCopyTSB = null;
                    }
                    if (mCutTSB != null)
                    {
                        CommandManager.GetCommand("CutElement").InvokerRemove(mCutTSB);
                        mCutTSB.Dispose();
                        mCutTSB = null;
                    }

                    // Contextual menu items
                    if (mEditTSMI != null)
                    {
                        CommandManager.GetCommand("NodeModify").InvokerRemove(mEditTSMI);
                        mEditTSMI.Dispose();
                        mEditTSMI = null;
                    }
                    if (mDeleteTSMI != null)
                    {
                        CommandManager.GetCommand("NodeDelete").InvokerRemove(mDeleteTSMI);
                        mDeleteTSMI.Dispose();
                        mDeleteTSMI = null;
                    }
                    if (mCopyTSMI != null)
                    {
                        CommandManager.GetCommand("CopyElement").InvokerRemove(mCopyTSMI);
                        mCopyTSMI.Dispose();
                        mCopyTSMI = null;
                    }
                    if (mCopyAsTemplateTSMI != null)
                    {
                        CommandManager.GetCommand("CopyAsTemplate").InvokerRemove(mCopyAsTemplateTSMI);
                        mCopyAsTemplateTSMI.Dispose();
                        mCopyAsTemplateTSMI = null;
                    }
                    if (mCutTSMI != null)
                    {
                        CommandManager.GetCommand("CutElement").InvokerRemove(mCutTSMI);
                        mCutTSMI.Dispose();
                        mCutTSMI = null;
                    }
                    // The dividers were never bound to a command, so they are only disposed.
                    if (mEDCSeparatorTSMI != null)
                    {
                        mEDCSeparatorTSMI.Dispose();
                        mEDCSeparatorTSMI = null;
                    }
                    if (mEDCSeparatorTSB != null)
                    {
                        mEDCSeparatorTSB.Dispose();
                        mEDCSeparatorTSB = null;
                    }
                }
            }
            finally
            {
                // Inside finally, so the base helper is disposed even if unbinding or disposing
                // one of these items throws.
                base.Dispose(disposing);
            }
        }

    }
}

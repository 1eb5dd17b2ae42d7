/*
 * Handles nodes of any element type, since its compatible type is the IElement interface itself.
 * Its menu and toolbar each offer new system, open system and import system elements. Each of the
 * three actions has a menu item and a toolbar button that are registered with the same named
 * command, so every command ends up with two invokers. Dispose removes all six registrations, and
 * OnChangeLanguage relabels all six, which requires both build methods to have run.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements;
using Studio.Infrastructure;
using Studio.Data.Model;
using Melrovex.Globalization;

namespace Studio.View.Module.General.NodeHelper
{
    public class UnsupportedNodeHelper : AbstractNodeHelper
    {
        #region Fields
        /// <summary>
        /// Created in BulidContextMenu. This import item is declared in this class and stays bound
        /// to the system-level import command until disposal.
        /// </summary>
        private ToolStripMenuItem mNewSystemTSMI;
        private ToolStripMenuItem mOpenSystemTSMI;
        private ToolStripMenuItem mImportSystemElementsTSMI;
        /// <summary>
        /// Created in BuildToolBar and drawn as icons only. Each one pairs with the menu item of
        /// the same action.
        /// </summary>
        private ToolStripButton mNewSystemTSB;
        private ToolStripButton mOpenSystemTSB;
        private ToolStripButton mImportSystemElementsTSB;
        
        #endregion

        #region Constructors

        public UnsupportedNodeHelper()
        {}
        
        #endregion

        #region Abstract classes implementations

        /// <summary>
        /// Has no compatibility check, so any element is wrapped and the result is never null. The
        /// proxy is passed uncast, and the element shares this helper's menu and toolbar.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            UnsupportedTLVElement tlvElement = new UnsupportedTLVElement(DataFacade.CreateProxy(element))
            {
                Menu = NodeContextMenu,
                Toolbar = NodeToolStrip,
            };

            tlvElement.Refresh();

            return tlvElement;
        }

        public override string CompatibleType
        {
            // Type.ToString gives the interface's namespace-qualified name rather than a concrete
            // data type.
            get { return typeof(IElement).ToString(); }
        }

        /// <summary>
        /// Each caption is the localized text followed by an ellipsis, so a resource text "Open
        /// system" becomes "Open system...". Each button is then registered with its command by
        /// name.
        /// </summary>
        protected override void BuildToolBar()
        {
            mNewSystemTSB = new ToolStripButton();
            mOpenSystemTSB = new ToolStripButton();
            mImportSystemElementsTSB = new ToolStripButton();

            NodeToolStrip.Items.AddRange(new ToolStripItem[] {
                mNewSystemTSB,
                mOpenSystemTSB,
                mImportSystemElementsTSB});

            mNewSystemTSB.Image = Properties.Resources.NewFolderHS;
            mNewSystemTSB.Name = "mNewSystemTSB";
            mNewSystemTSB.Text = String.Format("{0}...", LanguageResources.GetString("NewSystem"));
            mNewSystemTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mOpenSystemTSB.Image = Properties.Resources.MoveFolderHS;
            mOpenSystemTSB.Name = "mOpenSystemTSB";
            mOpenSystemTSB.Text = String.Format("{0}...", LanguageResources.GetString("OpenSystem"));
            mOpenSystemTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mImportSystemElementsTSB.Image = Properties.Resources.MoveToFolderHS;
            mImportSystemElementsTSB.Name = "mImportSystemElementsTSB";
            mImportSystemElementsTSB.Text = String.Format("{0}...", LanguageResources.GetString("ImportSystemElements"));
            mImportSystemElementsTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            CommandManager.GetCommand("NodeNewStorage").InvokerAdd(mNewSystemTSB);
            CommandManager.GetCommand("NodeAttachStorage").InvokerAdd(mOpenSystemTSB);
            CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerAdd(mImportSystemElementsTSB);
        }

        /// <summary>
        /// Same three actions as the toolbar, with matching images and commands. Here the caption
        /// shows as menu text rather than as a tooltip.
        /// </summary>
        protected override void BulidContextMenu()
        {
            mNewSystemTSMI = new ToolStripMenuItem();
            mOpenSystemTSMI = new ToolStripMenuItem();
            mImportSystemElementsTSMI = new ToolStripMenuItem();

            NodeContextMenu.Items.AddRange(new ToolStripItem[] {
                mNewSystemTSMI,
                mOpenSystemTSMI,
                mImportSystemElementsTSMI});

            mNewSystemTSMI.Name = "mNewSystemTSMI";
            mNewSystemTSMI.Text = String.Format("{0}...", LanguageResources.GetString("NewSystem"));
            mNewSystemTSMI.Image = Properties.Resources.NewFolderHS;

            mOpenSystemTSMI.Name = "mOpenSystemTSMI";
            mOpenSystemTSMI.Text = String.Format("{0}...", LanguageResources.GetString("OpenSystem"));
            mOpenSystemTSMI.Image = Properties.Resources.MoveFolderHS;

            mImportSystemElementsTSMI.Name = "mImportSystemElementsTSMI";
            mImportSystemElementsTSMI.Text =String.Format("{0}...", LanguageResources.GetString("ImportSystemElements"));
            mImportSystemElementsTSMI.Image = Properties.Resources.MoveToFolderHS;

            CommandManager.GetCommand("NodeNewStorage").InvokerAdd(mNewSystemTSMI);
            CommandManager.GetCommand("NodeAttachStorage").InvokerAdd(mOpenSystemTSMI);
            CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerAdd(mImportSystemElementsTSMI);
        }

        #endregion

        #region Methods override

        /// <summary>
        /// Rebuilds all six captions with the same "{0}..." format used at build time. If one place
        /// changed its format, a language switch would alter the visible text.
        /// </summary>
        protected override void OnChangeLanguage()
        {
            mNewSystemTSMI.Text = String.Format("{0}...", LanguageResources.GetString("NewSystem"));
            mOpenSystemTSMI.Text = String.Format("{0}...", LanguageResources.GetString("OpenSystem"));
            mNewSystemTSB.Text = String.Format("{0}...", LanguageResources.GetString("NewSystem"));
            mOpenSystemTSB.Text = String.Format("{0}...", LanguageResources.GetString("OpenSystem"));
            mImportSystemElementsTSMI.Text = String.Format("{0}...", LanguageResources.GetString("ImportSystemElements"));
            mImportSystemElementsTSB.Text = String.Format("{0}...", LanguageResources.GetString("ImportSystemElements"));

            base.OnChangeLanguage();
        }

        /// <summary>
        /// With disposing set, removes each button and each menu item from the command it was added
        /// to. The finally block guarantees base.Dispose runs even if a removal throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    CommandManager.GetCommand("NodeNewStorage").InvokerRemove(mNewSystemTSB);
                    CommandManager.GetCommand("NodeAttachStorage").InvokerRemove(mOpenSystemTSB);
                    CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerRemove(mImportSystemElementsTSB);

                    CommandManager.GetCommand("NodeNewStorage").InvokerRemove(mNewSystemTSMI);
                    CommandManager.GetCommand("NodeAttachStorage").InvokerRemove(mOpenSystemTSMI);
                    CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerRemove(mImportSystemElementsTSMI);
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        #endregion
    }
}

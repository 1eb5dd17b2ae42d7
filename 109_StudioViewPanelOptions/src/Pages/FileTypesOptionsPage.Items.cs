using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Studio.View.Library;
using Studio.View.Controls;
using Studio.Settings;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Model;
using Studio.Infrastructure;
using Studio.View.Panel.Explorer;
using Studio.Logger;
using Studio.Registry;
using Melrovex.TLV.Tree.NodeControls;
using Melrovex.TLV.Tree;
using Studio.View.Panel.Options.Properties;
using Studio.Data.Facade;
using System.Collections.ObjectModel;
using Studio.View.Module.Connection;
using Studio.Common;
using Studio.MsgBox;

namespace Studio.View.Panel.Options.Pages
{
    /// <summary>
    /// Tree node model for the file types page: carries display name, value, icon, parent link and
    /// the domain object in Tag.
    /// </summary>
    internal class BaseItem
    {
        private string mName = string.Empty;
        private string mValue = string.Empty;
        private Image mIcon;
        private BaseItem mParent;
        private FileTypesModel mOwner;
        private object mTag;
        private NodeTypeEnum mNodeType;
        internal BaseItem(FileTypesModel owner, BaseItem parent, NodeTypeEnum type, string name, string value, Image icon, object tag)
        {
            mOwner = owner;
            mParent = parent;
            mName = name;
            mValue = value;
            mIcon = icon;
            mNodeType = type;
            mTag = tag;
        }

        public virtual Image Icon
        {
            get
            {
                return mIcon;
            }
            set
            {
                mIcon = value;
            }
        }
        public virtual string Name
        {
            get { return mName; }
            set { mName = value; }
        }
        public virtual string Value
        {
            get { return mValue; }
            set { mValue = value; }
        }

        public BaseItem Parent
        {
            get { return mParent; }
            set { mParent = value; }
        }
        public FileTypesModel Owner
        {
            get { return mOwner; }
            set { mOwner = value; }
        }
        public object Tag
        {
            get { return mTag; }
            set { mTag = value; }
        }
        public NodeTypeEnum NodeType
        {
            get
            {
                return mNodeType;
            }
        }
        /// <summary>
        /// Looked up on every access from the shared per-node-type menu table; node types without a
        /// registered menu get no context menu.
        /// </summary>
        public ContextMenuStrip ContextMenuStrip
        {
            get
            {
                if (FileTypesOptionsPage.NodeContextMenus.Contains((int)this.NodeType))
                {
                    return FileTypesOptionsPage.NodeContextMenus[(int)this.NodeType];
                }
                else
                {
                    return null;
                }
            }
        }
    }

    internal class CustomNodeTextBox : NodeTextBox
    {
        internal CustomNodeTextBox()
        { }
        static System.Drawing.Font mBoldFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
        /// <summary>
        /// Bold marks file type nodes; related editors are navy when external, brown otherwise;
        /// related file types are brown when required, navy otherwise.
        /// </summary>
        protected override void OnDrawText(DrawEventArgs args)
        {
            // The finally block ensures the base draw always runs, even if styling throws.
            try
            {
                if (args.Node.Tag is FileTypeItem)
                {
                    args.Font = mBoldFont;
                }
                if (args.Node.Tag is RelatedEditorItem)
                {
                    RelatedEditorItem node = (RelatedEditorItem)args.Node.Tag;
                    args.TextColor = node.Data.IsExternal ? System.Drawing.Color.Navy : System.Drawing.Color.Brown;
                }
                else if (args.Node.Tag is RelatedFileTypeItem)
                {
                    RelatedFileTypeItem node = (RelatedFileTypeItem)args.Node.Tag;
                    args.TextColor = node.Data.IsRequired ? System.Drawing.Color.Brown : System.Drawing.Color.Navy;
                }
            }
            finally
            {
                base.OnDrawText(args);
            }
        }
    }

    internal class FileTypeItem : BaseItem
    {
        public FileTypeItem(FileTypesModel owner, ProtocolItem parent, string name, string value, FileType tag)
                : base(owner, parent, NodeTypeEnum.FileTypeNode, name, value, Studio.View.Panel.Options.Properties.Resources.DocumentHS, tag)
        {

        }
        /// <summary>
        /// Typed view of Tag; returns null if Tag holds something other than a FileType.
        /// </summary>
        public FileType Data
        {
            get
            {
                return Tag as FileType;
            }
            set
            {
                Tag = value;
            }
        }
    }

    internal class ProtocolItemKeyedCollection : KeyedCollection<int, ProtocolItem>
    {
        /// <summary>
        /// Keys protocols by the integer text of their Tag. A Tag that does not parse gives key 0,
        /// so several such items would collide on the same key.
        /// </summary>
        protected override int GetKeyForItem(ProtocolItem item)
        {
            int key = 0;
            try
            {
                int.TryParse(item.Tag.ToString(), out key);
            }
            catch (ArgumentException)
            { }

            return key;
        }

    }

    /// <summary>
    /// Sorts file types by extension using culture-sensitive string comparison; a null Data or
    /// Extension on x throws.
    /// </summary>
    internal class FileTypeComparer : Comparer<FileTypeItem>
    {
        public override int Compare(FileTypeItem x, FileTypeItem y)
        {
            return x.Data.Extension.CompareTo(y.Data.Extension);
        }
    }
}

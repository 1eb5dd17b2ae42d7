using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.View.Panel.Options.Properties;
using Studio.View.Library;

namespace Studio.View.Panel.Options.Pages
{
    /// <summary>
    /// Manage the context menus.
    /// </summary>
    public class NodeContextMenuCollection : KeyedCollection<int, ContextMenuStrip>
    {
        /// <summary>
        /// Returns the key of an item (context menu) (the tag of the menu).
        /// </summary>
        /// <param name="item">The item from which the key is extracted.</param>
        /// <returns>The item key.</returns>
        protected override int GetKeyForItem(ContextMenuStrip item)
        {
            // Null items are rejected, so a menu with no key never enters the collection.
            if (item == null)
            {
                throw new ArgumentException("item");
            }

            // The Tag must hold a boxed int, and that int is the lookup key. KeyedCollection
            // throws on a duplicate key, so two menus tagged with the same number cannot both be
            // added.
            if ((item.Tag != null) && (item.Tag is int))
            {
                return (int)item.Tag;
            }
            else
            {
                // A null tag or a tag of any other type throws here. Every menu must therefore be
                // tagged with an int before it is added.
                throw new ArgumentException("item.Tag");
            }
        }
    }

    /// <summary>
    /// Represent the protocol category.
    /// </summary>
    class ProtocolItem : BaseItem
    {
        /// <summary>
        /// Creates a new instance of the protocol item. 
        /// </summary>
        /// <param name="owner">The owning model.</param>
        /// <param name="name">The name of the item.</param>
        /// <param name="protocol">The id of the protocol.</param>
        public ProtocolItem(FileTypesModel owner, string name, int protocol)
          : base(owner, null, NodeTypeEnum.ProtocolNode, name, string.Empty, Resources.networkConnections, protocol)
        {
        }
    }

    /// <summary>
    /// Represent the Related editors category item.
    /// </summary>
    class RelatedEditorsItem : BaseItem
    {
        /// <summary>
        /// Creates a new instance of the Related editors category item.
        /// </summary>
        /// <param name="owner">The owning model.</param>
        /// <param name="parent">The parent item (the file type item).</param>
        internal RelatedEditorsItem(FileTypesModel owner, FileTypeItem parent)
            : base(owner, parent, NodeTypeEnum.RelatedEditorsNode, LanguageResources.GetString("Editors"), string.Empty, null, null)
        {
        }

        /// <summary>
        /// Gets or sets the caption of the item.
        /// For this item the name is read-only and always returns "Editors".
        /// </summary>
        public override string Name
        {
            // The caption is read from the localized resources on every get, so it follows the
            // current UI language.
            get
            {
                return LanguageResources.GetString("Editors");
            }

            // The value is still stored in the base, but the getter above never returns it.
            set
            {
                base.Name = value;
            }
        }

        /// <summary>
        /// Gets or sets the value attached to the item.
        /// </summary>
        public override string Value
        {
            get
            {
                return base.Value;
            }

            // Both accessors only forward to BaseItem, so Value behaves exactly as in the base
            // class.
            set
            {
                base.Value = value;
            }
        }
    }

    /// <summary>
    /// Represent a related file type item.
    /// </summary>
    class RelatedFileTypeItem : BaseItem
    {
        /// <summary>
        /// Creates a new instance of the related file type item.
        /// </summary>
        /// <param name="owner">The owning model.</param>
        /// <param name="parent">The parent item (the related file types item).</param>
        /// <param name="name">The name of the item.</param>
        /// <param name="value">The value of the item.</param>
        /// <param name="fileType">The related file type.</param>
        internal RelatedFileTypeItem(FileTypesModel owner, RelatedFileTypesItem parent, string name, string value, RelatedFileType fileType)
          : base(owner, parent, NodeTypeEnum.RelatedFileTypeNode, name, value, Resources.DocumentHS, fileType)
        {
        }

        /// <summary>
        /// Gets or sets the associated related file type.
        /// </summary>
        internal RelatedFileType Data
        {
            // This is a typed view of Tag. It returns null when Tag is empty or holds an object
            // that is not a RelatedFileType.
            get
            {
                return Tag as RelatedFileType;
            }

            // Setting Data overwrites Tag, including whatever was given to the constructor.
            set
            {
                Tag = value;
            }
        }
    }

    /// <summary>
    /// Represent the related file types category item.
    /// </summary>
    class RelatedFileTypesItem : BaseItem
    {
        /// <summary>
        /// Creates a new instance of the related file types category item.
        /// </summary>
        /// <param name="owner">The owning model.</param>
        /// <param name="parent">The parent item (the file type item).</param>
        internal RelatedFileTypesItem(FileTypesModel owner, FileTypeItem parent)
            : base(owner, parent, NodeTypeEnum.RelatedFileTypesNode, LanguageResources.GetString("RelatedTypes"), string.Empty, null, null)
        {
        }

        /// <summary>
        /// Gets or sets the caption of the item.
        /// For this item the name is read-only and always returns "related types".
        /// </summary>
        public override string Name
        {
            // As with the editors item, the caption always comes from the resources, and any name
            // that was set is ignored on read.
            get
            {
                return LanguageResources.GetString("RelatedTypes");
            }

            set
            {
                base.Name = value;
            }
        }
    }

    /// <summary>
    /// Represent a related editor item.
    /// </summary>
    class RelatedEditorItem : BaseItem
    {
        /// <summary>
        /// Creates a new instance of the related editor item.
        /// </summary>
        /// <param name="owner">The owning model.</param>
        /// <param name="parent">The parent item (the editors item).</param>
        /// <param name="name">The name of the item.</param>
        /// <param name="value">The value of the item.</param>
        /// <param name="editor">The editor data.</param>
        internal RelatedEditorItem(FileTypesModel owner, RelatedEditorsItem parent, string name, string value, IFileEditor editor)
          : base(owner, parent, NodeTypeEnum.RelatedEditorNode, name, value, Resources.WindowsHS, editor)
        {
        }

        /// <summary>
        /// Gets or sets the associated editor.
        /// </summary>
        internal IFileEditor Data
        {
           // This returns null when Tag does not hold an IFileEditor.
           get
            {
                return Tag as IFileEditor;
            }

            // This replaces Tag, so Data and Tag always refer to the same object.
            set
            {
                Tag = value;
            }
        }
    }
   
}

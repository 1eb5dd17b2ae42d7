/*
 * Serves as the tree model for a file-types options page. The roots are protocols, each protocol
 * lists its file types, each file type has two group nodes, and those groups list related file
 * types and related editors. Children are rebuilt from the presenter's FilesManager.Types on each
 * GetChildren call rather than cached. Deletions edit that registry directly and then raise
 * NodesRemoved, while modify and add calls raise change events so the view reloads. GetPathForItem
 * supplies the paths these events carry by following Parent links.
 */
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Studio.Data.Facade.FilesManagement;
using Studio.Logger;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Studio.View.Panel.Options.Pages
{
    internal class FileTypesModel : ITreeModel
    {
        #region Private Components

        /// <summary>
        /// Source of FilesManager, which is read on every child query and every deletion.
        /// </summary>
        private FileTypesOptionsPagePresenter mPresenter;
        /// <summary>
        /// Protocol nodes keyed by protocol number, filled only in the constructor; GetChildren
        /// indexes this collection with each registered type's ProtocolType.
        /// </summary>
        private readonly ProtocolItemKeyedCollection mProtocols = new ProtocolItemKeyedCollection();

        #endregion

        #region ITreeModel Implementation

        public FileTypesModel(FileTypesOptionsPagePresenter presenter, Dictionary<string, int> protocols)
        {
            mPresenter = presenter;
            // Each dictionary entry becomes one root node, with the key as display name and the
            // value as protocol number.
            foreach (KeyValuePair<string, int> pair in protocols)
            {
                ProtocolItem item = new ProtocolItem(this, pair.Key, pair.Value);
                mProtocols.Add(item);
            }

            // Create ProtocolItem for unknow protocols to avoid crash
            foreach (FileType fileType in mPresenter.FilesManager.Types)
            {
                // Example: if the registry holds a type with protocol 7 and the dictionary has no
                // 7, one "Not Supported" node with number 7 is added, so the indexer lookup in
                // GetChildren finds it; further types with protocol 7 reuse that node because
                // Contains is checked after each add.
                if (!mProtocols.Contains(fileType.ProtocolType))
                {
                    ProtocolItem item = new ProtocolItem(this, "Not Supported", fileType.ProtocolType);
                    mProtocols.Add(item);
                }
            }
        }

        /// <summary>
        /// Pushes the item and each ancestor, and Stack.ToArray yields them in pop order, so the
        /// path runs root first: an editor entry gives [ProtocolItem, FileTypeItem,
        /// RelatedEditorsItem, RelatedEditorItem]. A null item gives the empty path that
        /// GetChildren treats as the root.
        /// </summary>
        public TreePath GetPathForItem(BaseItem item)
        {
            if (item == null)
            {
                return TreePath.Empty;
            }
            else
            {
                Stack<Object> stack = new Stack<Object>();
                while (item != null)
                {
                    stack.Push(item);
                    item = item.Parent;
                }
                return new TreePath(stack.ToArray());
            }
        }

        /// <summary>
        /// Chooses children by the runtime type of the path's last node; a node of any other type
        /// gets an empty list.
        /// </summary>
        public IEnumerable GetChildren(TreePath treePath)
        {
            if (treePath.IsEmpty())
            {
                return mProtocols;
            }
            ProtocolItem protocol = treePath.LastNode as ProtocolItem;
            if (protocol != null)
            {
                List<FileTypeItem> items = new List<FileTypeItem>();
                items.Clear();
                // Entries with the same extension, compared case-insensitively, and the same
                // protocol collapse to one node, the first found: ".TXT" and ".txt" under protocol
                // 3 give a single item. Items are built for every protocol and filtered
                // afterwards.
                foreach (var type in mPresenter.FilesManager.Types)
                {
                    if (!items.Exists((FileTypeItem item) => {
                        return item.Data.Extension.Equals(type.Extension, StringComparison.OrdinalIgnoreCase) && item.Data.ProtocolType == type.ProtocolType;
                    }))
                    {
                        items.Add(new FileTypeItem(this, mProtocols[type.ProtocolType], type.Extension, type.Name, type));
                    } 
                }

                // Keeps only types whose protocol equals this node's Tag as an int, then orders
                // them with FileTypeComparer.
                var list = items.FindAll((FileTypeItem item) => { return (item.Data.ProtocolType == (int)protocol.Tag); });
                list.Sort(new FileTypeComparer());
                return list;
            }
            FileTypeItem fileType = treePath.LastNode as FileTypeItem;
            if (fileType != null)
            {
                // A file type has these two group children in this order, created afresh on each
                // call.
                return new BaseItem[] { new RelatedFileTypesItem(this, fileType), new RelatedEditorsItem(this, fileType) };
            }
            RelatedEditorsItem relatedEditors = treePath.LastNode as RelatedEditorsItem;
            if (relatedEditors != null)
            {
                List<BaseItem> relatedItems = new List<BaseItem>();
                RelatedEditorsItem domainRelatedEditors = relatedEditors as RelatedEditorsItem;
                // The group's Parent is the owning file type; if it is not a FileTypeItem, the
                // list stays empty.
                FileTypeItem parentFileTypeItem = domainRelatedEditors.Parent as FileTypeItem;
                if (parentFileTypeItem != null)
                {
                    parentFileTypeItem.Data.RelatedEditors.ForEach((IFileEditor editor) =>
                    {
                        // The editor kind is looked up as a localised string and shown in
                        // parentheses after the editor name.
                        String relatedEditorItem = LanguageResources.GetString(editor.IsExternal ? "External Editor" : "Internal Editor");
                        relatedItems.Add(new RelatedEditorItem(this, relatedEditors, editor.Name, string.Format("({0})", relatedEditorItem), editor));
                    });
                }
                return relatedItems;
            }
            RelatedFileTypesItem relatedFileTypes = treePath.LastNode as RelatedFileTypesItem;
            if (relatedFileTypes != null)
            {
                List<BaseItem> relatedItems = new List<BaseItem>();
                RelatedFileTypesItem domainRelatedFileTypes = relatedFileTypes as RelatedFileTypesItem;
                FileTypeItem parentFileTypeItem = domainRelatedFileTypes.Parent as FileTypeItem;
                if (parentFileTypeItem != null)
                {
                    parentFileTypeItem.Data.RelatedTypes.ForEach((RelatedFileType relatedFileType) =>
                    {
                        // Each entry shows the related type's extension and name and keeps the
                        // RelatedFileType link as its data, which DeleteItem later removes.
                        relatedItems.Add(new RelatedFileTypeItem(this, relatedFileTypes, relatedFileType.RelatedType.Extension, relatedFileType.RelatedType.Name, relatedFileType));
                    });
                }
                return relatedItems;
            }
            return new List<BaseItem>();
        }

        /// <summary>
        /// Only related-editor and related-file-type entries are leaves; protocols, file types and
        /// both group nodes can expand.
        /// </summary>
        public bool IsLeaf(TreePath treePath)
        {
            BaseItem item = treePath.LastNode as BaseItem;
            return (item.NodeType == NodeTypeEnum.RelatedEditorNode) || (item.NodeType == NodeTypeEnum.RelatedFileTypeNode);
        }

        #endregion

        #region ITreeModel Members

        public event EventHandler<TreeModelEventArgs> NodesChanged;

        public event EventHandler<TreeModelEventArgs> NodesInserted;

        public event EventHandler<TreeModelEventArgs> NodesRemoved;

        public event EventHandler<TreePathEventArgs> StructureChanged;

        #endregion

        #region Delete Interface

        /// <summary>
        /// First removes from every registered type any related-type link pointing at fileType,
        /// then removes fileType itself. Returns true only if fileType was in the registry, though
        /// the links are removed either way.
        /// </summary>
        private bool DeleteFileType(Studio.Data.Facade.FilesManagement.FileType fileType)
        {
            foreach (Studio.Data.Facade.FilesManagement.FileType type in mPresenter.FilesManager.Types)
            {
                if (type.ContainsRelatedType(fileType))
                {
                    type.RelatedTypes.Remove(type.GetRelatedFileType(fileType));
                }
            }
            if (mPresenter.FilesManager.Types.Contains(fileType))
            {
                mPresenter.FilesManager.Types.Remove(fileType);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Maps a tree node back to registry data and removes it; for related entries, item.Parent
        /// is the group node and item.Parent.Parent is the file type that owns the list.
        /// </summary>
        public void DeleteItem(BaseItem item)
        {
            bool deleteDone = false;
            try
            {
                switch (item.NodeType)
                {
                    case NodeTypeEnum.FileTypeNode:
                        {
                            FileTypeItem fileTypeItem = item as FileTypeItem;
                            if (fileTypeItem != null)
                            {
                                deleteDone = DeleteFileType(fileTypeItem.Data);
                            }
                            break;
                        }
                    case NodeTypeEnum.RelatedEditorNode:
                        {
                            RelatedEditorItem editorItem = item as RelatedEditorItem;
                            if (editorItem != null)
                            {
                                IFileEditor editor = editorItem.Data;
                                FileTypeItem fileTypeItem = null;
                                if (item.Parent != null)
                                {
                                    // The grandparent is the file type whose RelatedEditors list
                                    // holds this editor.
                                    fileTypeItem = item.Parent.Parent as FileTypeItem;
                                }
                                // Removal happens only when the editor is actually in that list,
                                // so deleteDone reflects a real change.
                                if (editor != null && fileTypeItem != null && fileTypeItem.Data.RelatedEditors.Contains(editor))
                                {
                                    fileTypeItem.Data.RelatedEditors.Remove(editor);
                                    deleteDone = true;
                                }
                            }
                            break;
                        }
                    case NodeTypeEnum.RelatedFileTypeNode:
                        {
                            RelatedFileTypeItem relatedFileTypeItem = item as RelatedFileTypeItem;
                            if (relatedFileTypeItem != null)
                            {
                                RelatedFileType relatedFileType = relatedFileTypeItem.Data;
                                FileTypeItem fileTypeItem = null;
                                if (item.Parent != null)
                                {
                                    // As for editors, the grandparent owns the RelatedTypes list
                                    // holding this link.
                                    fileTypeItem = item.Parent.Parent as FileTypeItem;
                                }
                                if (relatedFileType != null && fileTypeItem != null && fileTypeItem.Data.RelatedTypes.Contains(relatedFileType))
                                {
                                    fileTypeItem.Data.RelatedTypes.Remove(relatedFileType);
                                    deleteDone = true;
                                }
                            }
                            break;
                        }
                    default:
                        break;

                }
            }
            finally
            {
                // NodesRemoved fires only after a successful removal, naming the item under the
                // path of its parent container.
                if (deleteDone)
                {
                    if (NodesRemoved != null)
                    {
                        NodesRemoved(this, new TreeModelEventArgs(GetPathForItem(item.Parent), new Object[] { item }));
                    }
                }
            }
        }

        #endregion

        #region Modify Interface

        /// <summary>
        /// Treats every change as structural by default.
        /// </summary>
        public void ModifyItem(BaseItem item)
        {
            ModifyItem(item, true);
        }

        /// <summary>
        /// NodesChanged reports the item under its parent's path; when isStructureChange is true,
        /// StructureChanged also fires for the item's own path, and ForceUpdate then raises a
        /// further StructureChanged in every case.
        /// </summary>
        public void ModifyItem(BaseItem item, bool isStructureChange)
        {
            try
            {
            }
            finally
            {
                if (NodesChanged != null)
                {
                    NodesChanged(this, new TreeModelEventArgs(GetPathForItem(item.Parent), new Object[] { item }));
                }
                // Generate structure changed event
                if (isStructureChange && StructureChanged != null)
                {
                    StructureChanged(this, new TreePathEventArgs(GetPathForItem(item)));
                }

                ForceUpdate();
            }
        }

        #endregion

        #region Adding Interface
        /// <summary>
        /// Because children are rebuilt from the registry on demand, adding only triggers a full
        /// refresh, and the type appears only if it is in FilesManager.Types.
        /// </summary>
        public void AddItem(Studio.Data.Facade.FilesManagement.FileType fileType)
        {
            if (mProtocols.Contains(fileType.ProtocolType))
            {
                ProtocolItem item = mProtocols[fileType.ProtocolType];
            }
            try
            {
            }
            finally
            {
                ForceUpdate();
            }
        }
        #endregion

        #region Support methods
        /// <summary>
        /// Raises StructureChanged with no path given, asking the view to reload; nothing happens
        /// when no handler is attached.
        /// </summary>
        internal void ForceUpdate()
        {
            if (StructureChanged != null)
            {
                StructureChanged(this, new TreePathEventArgs());
            }
        }
        #endregion
    }
}

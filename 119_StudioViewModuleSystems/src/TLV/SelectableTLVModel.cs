/*
 * Builds a checkable tree of system elements in which each node can be hidden by a chosen export
 * or import filter and greyed out by a chosen structure level. The base model calls CreateNode for
 * each element, and CreateNode applies both the filter and the level rule. ResetElementsActivity
 * reapplies only the level rule to an existing subtree when the level changes. GetSelectedElements
 * walks the node tree alongside a deep clone of the root element: it prunes unchecked branches
 * from the clone and collects the topmost checked elements below the chosen level, so the live
 * element tree is left as it is.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.File;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.View.Module.Connection.TLV.Elements.Connection;
using Studio.View.Module.General.TLV.Elements.ConnectionsFolder;

namespace Studio.View.Module.Systems.TLV
{
    public class SelectableTLVModel : TLVModel
    {
        /// <summary>
        /// Null means no level restriction: every node is active, and any checked node can be
        /// collected by GetSelectedElements. The constructor sets it.
        /// </summary>
        public SystemStructureLevelEnum? LevelSelection { get; protected set; }

        public SelectableTLVModel(SystemStructureLevelEnum? level, NodeHelperCollection helpers, INodeSelector selector, SelectableTLVModelFilter filter)
            : base(helpers)
        {
            LevelSelection = level;
            nodeSelector = selector;
            modelFilter = filter;
        }

        public enum SelectableTLVModelFilter
        {
            NotSpecified = 0,
            ExportSystemElements = 1,
            ImportSystemElements = 2,
            ExportMCLCIDFiles = 3,
            ExprotSettings = 4
        }

        /// <summary>
        /// NotSpecified turns hiding off in CreateNode; every other value picks a rule in
        /// GetElementVisibility.
        /// </summary>
        private SelectableTLVModelFilter modelFilter;

        /// <summary>
        /// Pobiera wybrane elementy
        /// </summary>
        /// <returns></returns>
        public List<IElement> GetSelectedElements()
        {
            List<IElement> selectedElements = new List<IElement>();

            //jeżeli uchwyt nie jest zaznaczony, nie trzeba budować drzewa zaznaczeń
            if (Root.IsSelected == System.Windows.Forms.CheckState.Unchecked)
                return selectedElements;

            //drzewo zaznaczeń budowane jest na klonie drzewa, dzięki czemu nie zmieniamy oryginalnego drzewa
            IElement root = Root.Data.Data.DeepClone();
            // The returned elements are subtrees of this clone, so they carry the pruning that
            // SelectElements applies to it.
            SelectElements(Root, root, true, selectedElements);

            return selectedElements;
        }

        protected override TLVElement CreateNode(IElement element)
        {
            TLVElement node = base.CreateNode(element);

            if (node.Data != null && node.Data.Data != null)
            {
                if (modelFilter != SelectableTLVModelFilter.NotSpecified)
                {
                    // Visibility is computed after the base node exists, so
                    // GetExportImportSystemElementsVisibility sees whatever IsHidden value the
                    // base CreateNode already set.
                    node.IsHidden = !GetElementVisibility(node);
                }

                // With no level chosen every node is active, so grey only appears when a level was
                // passed to the constructor.
                bool isActive = (!LevelSelection.HasValue) ? true : GetElementActivity(node.Data.Data, LevelSelection.Value);

                node.IsActive = isActive;
                node.ForeColor = isActive ? Color.Black : Color.Gray;

                // The System node is always bold; it is drawn black again when its selector has
                // no destination type or the destination is a StorageProxy, even if the level rule
                // greyed it.
                if (node.Data.Data != null && node.Data.Data.Level == SystemStructureLevelEnum.System)
                {
                    node.NodeFont = node.BoldViewFont;

                    if (node.NodeSelector != null)
                    {
                        if (node.NodeSelector.DestinationElementType == null || node.NodeSelector.DestinationElementType is StorageProxy)
                        {
                            node.ForeColor = Color.Black;
                        }
                    }
                }
            }
            return node;
        }

        private void SelectElements(TLVElement tlvElement, IElement element, bool isRoot, List<IElement> selectedElement)
        {
            // An unchecked node drops its element from the parent's list in the clone, matched by
            // name, so the branch vanishes from any ancestor already collected. With duplicate
            // sibling names the first match is removed, and the unchecked node's children are not
            // visited.
            if (tlvElement.IsSelected == System.Windows.Forms.CheckState.Unchecked)
            {
                if (element.Parent != null)
                {
                    for (int i = 0; i < element.Parent.Elements.Count; i++)
                    {
                        if (element.Parent.Elements[i].Name.Equals(tlvElement.Data.Data.Name))
                        {
                            element.Parent.Elements.RemoveAt(i);
                            break;
                        }
                    }
                }
            }
            else
            {
                //isRoot oznacza że nie znaleziono gałęzi kończącej poziomem od którego zaczyna się zaznaczanie 
                if (isRoot)
                {
                    //nie mamy ustawionego wybranego poziomu lub wybrany poziom jest niższy od zaznaczonego elementu
                    if (!LevelSelection.HasValue || LevelSelection.Value < element.Level)
                    {
                        // The first checked element whose Level compares greater than the chosen
                        // level is collected whole. Clearing isRoot stops its descendants from
                        // being collected again, but they are still visited so that unchecked ones
                        // get pruned from it. Indeterminate counts as checked here, so partly
                        // checked branches are walked too.
                        selectedElement.Add(element);
                        isRoot = false;
                    }
                }

                foreach (TLVElement child in tlvElement.Children)
                {
                    int index = -1;
                    // Children are paired with clone elements by name, not by position, because a
                    // recursive call for an earlier sibling may already have removed its element
                    // from element.Elements and shifted the indices.
                    for (int i = 0; i < element.Elements.Count; i++)
                    {
                        if (element.Elements[i].Name.Equals(child.Data.Data.Name))
                        {
                            index = i;
                            break;
                        }
                    }

                    if (index == -1)
                    {
                        // A child with no same-named element in the clone aborts the whole
                        // GetSelectedElements call.
                        throw new System.Exception("TLVElement elements are not consistent with IElement structure");
                    }

                    SelectElements(child, element.Elements[index], isRoot, selectedElement);
                }
            }
        }

        /// <summary>
        /// False greys the element out: anything at or above the chosen level, or whose parent is
        /// above it, is inactive. Example: with VoltageLevel chosen, a Substation or a direct child of a
        /// Substation is inactive. Levels not listed, Element among them, leave every element
        /// active.
        /// </summary>
        private bool GetElementActivity(IElement data, SystemStructureLevelEnum levelSelection)
        {
            switch (levelSelection)
            {
                case SystemStructureLevelEnum.System:
                    if (data.Level == SystemStructureLevelEnum.System)
                        return false;
                    else
                        return true;
                case SystemStructureLevelEnum.Substation:
                    if (data.Level == SystemStructureLevelEnum.System ||
                        data.Level == SystemStructureLevelEnum.Substation ||
                        (data.Parent != null && data.Parent.Level == SystemStructureLevelEnum.System))
                        return false;
                    else
                        return true;
                case SystemStructureLevelEnum.VoltageLevel:
                    if (data.Level == SystemStructureLevelEnum.System ||
                        data.Level == SystemStructureLevelEnum.Substation ||
                        data.Level == SystemStructureLevelEnum.VoltageLevel ||
                        (data.Parent != null && 
                        (data.Parent.Level == SystemStructureLevelEnum.System || 
                        data.Parent.Level == SystemStructureLevelEnum.Substation)))
                        return false;
                    else
                        return true;
                case SystemStructureLevelEnum.Bay:
                    if (data.Level == SystemStructureLevelEnum.System ||
                        data.Level == SystemStructureLevelEnum.Substation ||
                        data.Level == SystemStructureLevelEnum.VoltageLevel ||
                        data.Level == SystemStructureLevelEnum.Bay ||
                        (data.Parent != null && 
                        (data.Parent.Level == SystemStructureLevelEnum.System || 
                         data.Parent.Level == SystemStructureLevelEnum.Substation || 
                         data.Parent.Level == SystemStructureLevelEnum.VoltageLevel)))
                        return false;
                    else
                        return true;
            }

            return true;
        }

        private bool GetElementVisibility(TLVElement tlvElement)
        {
            // NotSpecified falls through to true, though CreateNode does not call this method for
            // it.
            switch (modelFilter)
            {
                case SelectableTLVModelFilter.ExportMCLCIDFiles:
                    return ElementContainsSpecifiedFileTypes(tlvElement, new int[] { 9, 14 }); // .mcl, .cid
                case SelectableTLVModelFilter.ExprotSettings:
                    return  ElementContainsSpecifiedFileTypes(tlvElement, new int[] { 1 });
                case SelectableTLVModelFilter.ExportSystemElements:
                case SelectableTLVModelFilter.ImportSystemElements:
                    return GetExportImportSystemElementsVisibility(tlvElement);
            }

            return true;
        }

        private bool ElementContainsSpecifiedFileTypes(TLVElement tlvElement, IEnumerable<int> fileTypesEnums)
        {
            // Connection folders and connections are never shown under the file-type filters.
            if (tlvElement is ConnectionsFolderTLVElement || tlvElement is ConnectionTLVElement)
                return false;

            if (tlvElement is FileTLVElement)
            {
                // A file node is shown only when its DataFile sits directly in a DataFileFolder
                // whose FolderTypeId is in the list; any other file node is hidden.
                if (((FileTLVElement)tlvElement).Data != null)
                {
                    if (((FileTLVElement)tlvElement).Data.Data is DataFile)
                    {
                        if (((DataFile)((FileTLVElement)tlvElement).Data.Data).Parent is DataFileFolder)
                        {
                            return fileTypesEnums.Contains(((DataFileFolder)((DataFile)((FileTLVElement)tlvElement).Data.Data).Parent).FolderTypeId);
                        }
                    }
                }

                return false;
            }
            else if (tlvElement != null && tlvElement.Data != null && tlvElement.Data.Data != null)
            {
                // Device ports are hidden outright. Any other element with data is shown if at
                // least one file returned by GetAllChildrenByType lies in a folder of a listed
                // type, so containers of such files stay visible as the path to them.
                if (tlvElement.Data.Data is DataDevicePort)
                    return false;

                var files = tlvElement.Data.Data.GetAllChildrenByType<DataFile>();

                return (files != null && files.Any(f =>
                    f.Parent is DataFileFolder && fileTypesEnums.Contains(((DataFileFolder)f.Parent).FolderTypeId)));
            }

            // A node without data stays visible.
            return true;
        }

        private bool GetExportImportSystemElementsVisibility(TLVElement tlvElement)
        {
            // A node the base model already hid stays hidden.
            if (tlvElement.IsHidden)
                return false;

            // These filters show only the system structure: connections, file folders and files
            // are hidden, as are user data folders whose element hangs under a device port.
            if (tlvElement is ConnectionsFolderTLVElement ||
                tlvElement is ConnectionTLVElement ||
                tlvElement is FileFolderTLVElement ||
                tlvElement is FileTLVElement)
            {
                return false;
            }
            else if (tlvElement is UserDataFolderTLVElement && 
                     tlvElement.Data != null && 
                     tlvElement.Data.Data != null && 
                     tlvElement.Data.Data.Parent != null && 
                     tlvElement.Data.Data.Parent is DataDevicePort)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Recomputes activity for the given node and then, depth-first, for all its children. A
        /// device that turns inactive is also unchecked, while one that becomes active again keeps
        /// its current check state. Hidden state, font and the System-node colour override from
        /// CreateNode are not revisited here.
        /// </summary>
        public void ResetElementsActivity(SystemStructureLevelEnum? selectionLevel, TLVElement element)
        {
            bool isActive = (!selectionLevel.HasValue) ? true : GetElementActivity(element.Data.Data, selectionLevel.Value);

            if (element.Data.Data is DataDevice && !isActive)
                element.IsSelected = System.Windows.Forms.CheckState.Unchecked;
            
            element.IsActive = isActive;
            element.ForeColor = isActive ? Color.Black : Color.Gray;

            if (element.Children.Count > 0)
            {
                foreach (var el in element.Children)
                {
                    ResetElementsActivity(selectionLevel, el);
                }
            }
        }
    }
}

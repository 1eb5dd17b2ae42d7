/*
 * Shared tree model for the device views. It holds the top-level node list, answers child and leaf
 * queries for a tree control, and supplies the helpers that derived constructors call to build
 * type and version nodes. CreateTypeNode is the main builder: it fills a type node's suppliers,
 * description and languages and, when versions are distinguished, wraps each software version in a
 * DeviceType held by a version child with its own languages and install state. The selection
 * members record the checked nodes and push the choice down to the types' language selection. They
 * also keep a running size total in which each type, and each parent's non-versioned files, count
 * once even when the type sits under several sibling nodes; each change to the total is reported
 * through SelectedElementChanged.
 */
using Melrovex.Globalization;
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Interface;
using TORVATRA.Helpers;
using TORVATRA.TLV.Models;
using TORVATRA.TreeMap;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;

namespace TORVATRA.TLVModels
{
    public abstract class DMAbstractModel : TORVATRA.TLV.Models.IExtendedTreeModel
    {
        /// <summary>
        /// Display labels for the three protocol family nodes; GetProtocolNodeName maps the
        /// Courier, IEC870-5-103 and Modbus protocol strings to them.
        /// </summary>
        private const string IECNode = "Px30/Px30C/Cx30/PG88/PG89";
        private const string CourierNode = "Px40/K/L/Px20(Courier)";
        private const string ModbusNode = "Px10/V11x/Tortenor P1/Px20/Px20C/M/Modulex";

        public event EventHandler<Melrovex.TLV.Tree.TreeModelEventArgs> NodesChanged;

        public event EventHandler<Melrovex.TLV.Tree.TreeModelEventArgs> NodesInserted;

        public event EventHandler<Melrovex.TLV.Tree.TreeModelEventArgs> NodesRemoved;

        public event EventHandler<Melrovex.TLV.Tree.TreePathEventArgs> StructureChanged;

        /// <summary>
        /// Top-level nodes. The constructor creates the list empty, and the derived constructors
        /// fill it.
        /// </summary>
        protected List<TreeElement> tree;

        public List<TreeElement> Tree
        {
            get { return tree; }
        }

        /// <summary>
        /// Nodes currently checked or marked indeterminate; sibling checks and size accounting both
        /// consult this list.
        /// </summary>
        protected List<TreeElement> selectedNodes;

        public List<TreeElement> SelectedNodes
        {
            get { return selectedNodes; }
        }

        /// <summary>
        /// A path whose last node is null stands for the root, so the top-level list is returned;
        /// otherwise the node's Children list, which may be null.
        /// </summary>
        public virtual IEnumerable GetChildren(Melrovex.TLV.Tree.TreePath treePath)
        {
            if (treePath.LastNode == null)
                return tree;
            else
                return (treePath.LastNode as TreeElement).Children;
        }

        /// <summary>
        /// A node with null or empty Children is a leaf; the path's last node must be a
        /// TreeElement.
        /// </summary>
        public virtual bool IsLeaf(Melrovex.TLV.Tree.TreePath treePath)
        {
            TreeElement node = treePath.LastNode as TreeElement;
            if (node.Children == null || node.Children.Count == 0)
                return true;
            else return false;
        }

        #region Versions and Languages
        /// <summary>
        /// Distinct file languages, kept in first-seen order.
        /// </summary>
        private List<string> GetAvailableTypeLanguage(List<IModelFile> files)
        {
            List<string> stringList = new List<string>();
            foreach (IModelFile modelFile in files)
            {
                if (!stringList.Contains(modelFile.Language))
                    stringList.Add(modelFile.Language);
            }
            return stringList;
        }

        /// <summary>
        /// For each non-empty selected language that occurs more than once, removes only one
        /// occurrence. For example, {en, en, de} with en selected becomes {en, de}, while {en, en,
        /// en} keeps two copies of en.
        /// </summary>
        private void DeleteSameLanguage(List<string> listToRemove, List<string> selectedLanguages)
        {
            foreach (string language in selectedLanguages)
            {
                if (!string.IsNullOrEmpty(language))
                {
                    if (listToRemove.FindAll((Predicate<string>)Helpers.Predicates.SearchAllObject(language)).Count > 1)
                        listToRemove.Remove(language);
                }
            }
        }

        /// <summary>
        /// Splits on commas, trims, drops empty entries and sorts with the default string comparer.
        /// Every entry containing "Legacy" collapses into a single "Legacy" placed last, so "Beta,
        /// Legacy X, Alpha" becomes "Alpha, Beta, Legacy". The input needs at least one non-empty
        /// entry, because the final Remove strips the trailing ", ".
        /// </summary>
        protected string SortSuppliers(string unsortedSupplier)
        {
            string[] strArray = unsortedSupplier.Split(new char[1]
            {
                ','
            }, StringSplitOptions.RemoveEmptyEntries);
            for (int index = 0; index < strArray.Length; ++index)
                strArray[index] = strArray[index].Trim();
            List<string> stringList = new List<string>();
            foreach (string str in strArray)
            {
                if (!string.IsNullOrEmpty(str))
                    stringList.Add(str);
            }
            strArray = stringList.ToArray();
            Array.Sort<string>(strArray);
            bool flag = false;
            StringBuilder stringBuilder = new StringBuilder();
            foreach (string str in strArray)
            {
                if (str.Contains("Legacy"))
                    flag = true;
                else
                    stringBuilder.Append(str.Trim() + ", ");
            }
            if (flag)
                stringBuilder.Append("Legacy, ");
            return stringBuilder.Remove(stringBuilder.Length - 2, 2).ToString();
        }

        /// <summary>
        /// An empty or null supplier string means "Legacy". A single supplier is returned as is,
        /// and only comma lists are normalized.
        /// </summary>
        protected string GetSuppliers(IType type)
        {
            string suppliers = type.Suppliers;
            if (string.IsNullOrEmpty(suppliers))
                return "Legacy";
            if (suppliers.Contains(","))
                suppliers = SortSuppliers(suppliers);
            return suppliers;
        }

        /// <summary>
        /// Keeps the type's languages that are also selected, sorted and space-joined with a
        /// trailing space (for example "de en "); UpdateSelections later splits this string on
        /// spaces. The node is active only if at least one language matched.
        /// </summary>
        protected void SetLanguages(IType type, TreeElement element, List<string> selectedLanguages)
        {
            StringBuilder stringBuilder = new StringBuilder();
            List<string> languagesAsReadOnlyStrings = new List<string>((IEnumerable<string>)type.AvalibleLanguagesAsReadOnlyStrings);
            this.DeleteSameLanguage(languagesAsReadOnlyStrings, selectedLanguages);
            languagesAsReadOnlyStrings.Sort();
            foreach (string str in languagesAsReadOnlyStrings)
            {
                if (selectedLanguages.Contains(str))
                    stringBuilder.AppendFormat("{0} ", (object)str);
            }
            element.Languages = stringBuilder.ToString();
            element.IsActive = stringBuilder.Length > 0;
        }

        /// <summary>
        /// Joins group descriptions with ", ", so groups described "A" and "B" give "A, B"; without
        /// groups the localized "Unknown" is used.
        /// </summary>
        protected string GetDescription(IType type)
        {
            if (type.GroupList != null && type.GroupList.Count > 0)
            {
                StringBuilder stringBuilder = new StringBuilder();
                foreach (GroupDescription group in type.GroupList.AsReadOnly())
                {
                    stringBuilder.Append(group.Description);
                    stringBuilder.Append(", ");
                }
                stringBuilder.Remove(stringBuilder.Length - 2, 2);
                return stringBuilder.ToString().Trim();
            }
            else
            {
                return LanguageResources.GetString("Unknown");
            }
        }

        /// <summary>
        /// The dictionary works only as a set of distinct, non-empty supplier names from both
        /// lists. It returns null when there are none; otherwise the names go to SortSuppliers,
        /// whose split drops the trailing ", " left by the loop.
        /// </summary>
        protected string GetSuppliers(List<IModelFile> versionedFiles, List<IModelFile> notVersionedFiles)
        {
            Dictionary<string, int> dictionary = new Dictionary<string, int>();
            foreach (IModelFile versionedFile in versionedFiles)
            {
                if (!string.IsNullOrEmpty(versionedFile.SupplierName))
                    dictionary[versionedFile.SupplierName] = 0;
            }
            if (notVersionedFiles != null)
            {
                foreach (IModelFile notVersionedFile in notVersionedFiles)
                {
                    if (!string.IsNullOrEmpty(notVersionedFile.SupplierName))
                        dictionary[notVersionedFile.SupplierName] = 0;
                }
            }
            if (dictionary.Keys.Count == 0)
                return (string)null;
            string unsortedSupplier = string.Empty;
            foreach (string key in dictionary.Keys)
                unsortedSupplier += key + ", ";
            return this.SortSuppliers(unsortedSupplier);
        }

        /// <summary>
        /// Both lists receive the same names: the selected languages this version offers. Any model
        /// file outside the "*" support list whose language is not among them loses AllowInstall,
        /// so only the chosen languages install. The node is active only when at least one language
        /// remains.
        /// </summary>
        protected void SetVersionLanguages(TreeElement typeNode, DeviceType deviceType, List<string> selectedLanguages)
        {
            List<string> stringList1 = new List<string>();
            List<string> stringList2 = new List<string>();
            foreach (ILanguage language in deviceType.AvalibleLanguages)
            {
                if (selectedLanguages.Contains(language.Name))
                {
                    stringList1.Add(language.Name);
                    stringList2.Add(language.Name);
                }
            }
            bool flag = false;
            // For IEC870-5-103, when English is selected but this version offers no English, a
            // German file stands in for it: "en" is listed. The flag is set only when German is
            // not itself listed, and it keeps the German files installable. For example, selected
            // {en} with a German-only version gives Languages "en ", an active node, and German
            // files that keep AllowInstall.
            if (deviceType.Protocol == "IEC870-5-103" && !stringList2.Contains("en") && selectedLanguages.Contains("en"))
            {
                foreach (IModelFile modelFile in deviceType.ModelFiles)
                {
                    if (modelFile.Language == "de")
                    {
                        stringList1.Add("en");
                        stringList2.Add("en");
                        if (stringList2.Contains("de"))
                            break;
                        flag = true;
                        break;
                    }
                }
            }
            // Language-independent files and files in the "*" support list are never disabled
            // here.
            foreach (IModelFile modelFile in deviceType.ModelFiles)
            {
                if (modelFile.Language != "lang_ind")
                {
                    if (!deviceType.VersionList.ContainsKey("*") || deviceType.VersionList.ContainsKey("*") && !deviceType.VersionList["*"].Contains(modelFile))
                    {
                        if (!stringList2.Contains(modelFile.Language) && !(modelFile.Language.Equals("de") & flag))
                            modelFile.AllowInstall = false;
                    }
                }
            }
            stringList1.Sort();
            StringBuilder stringBuilder = new StringBuilder();
            foreach (string str in stringList1)
                stringBuilder.AppendFormat("{0} ", (object)str);
            typeNode.Languages = stringBuilder.ToString();
            typeNode.IsActive = stringList2.Count != 0;
        }

        /// <summary>
        /// Always returns a new node named after the device type, holding that DeviceType as its
        /// single entry in Types.
        /// </summary>
        protected TreeElement CreateVersionNode(DeviceType deviceType)
        {
            TreeElement treeElement = this.CreateTreeElement(deviceType.Name);
            List<IType> types = treeElement.Types;
            if (types == null)
            {
                types = new List<IType>();
                treeElement.Types = types;
            }
            types.Add((IType)deviceType);
            return treeElement;
        }

        protected DeviceType CreateDeviceType(string versionName, List<IModelFile> versionedFiles, List<IModelFile> notVersionedFiles, IType type, List<string> selectedLanguges)
        {
            DeviceType deviceType = new DeviceType("S/w vers. " + versionName, type.Protocol) { Parent = type };
            List<string> typeLanguage = this.GetAvailableTypeLanguage(versionedFiles);
            bool deCheckEn = false;
            // deCheckEn is set when English is selected, German is not, and this version has
            // German files, so German is pulled in to stand for English.
            if (type.Protocol == "IEC870-5-103" && selectedLanguges.Contains("en") && (!selectedLanguges.Contains("de") && typeLanguage.Contains("de")))
                deCheckEn = true;
            List<IModelFile> supportFile = new List<IModelFile>();
            foreach (ILanguage language in (IEnumerable<ILanguage>)type.AvalibleLanguages)
            {
                if (typeLanguage.Contains(language.Name) && (deCheckEn && language.Name.Equals("de") || (selectedLanguges.Contains(language.Name) || language.Name == "lang_ind")))
                {
                    List<IModelFile> modelFiles = versionedFiles.FindAll((Predicate<IModelFile>)Helpers.Predicates.SearchForLangFile(language.Name));
                    deviceType.ModelFiles.AddRange((IEnumerable<IModelFile>)modelFiles);
                    long size = 0;
                    foreach (IModelFile modelFile in modelFiles)
                    {
                        if (modelFile.Language == language.Name)
                            size += modelFile.Size;
                    }
                    // Support files are collected per taken language here, and the
                    // language-independent support files are appended once afterwards.
                    if (language.Name != "lang_ind" && notVersionedFiles != null)
                    {
                        supportFile.AddRange((IEnumerable<IModelFile>)notVersionedFiles.FindAll((Predicate<IModelFile>)Helpers.Predicates.SearchForLangFile(language.Name)));
                    }
                    Language language1 = new Language(language.Name, size) { ModelFiles = modelFiles };
                    if (language1.ModelFiles.Count > 0)
                        deviceType.AvalibleLanguages.Add((ILanguage)language1);
                }
            }
            // The support files are stored under the "*" key and in ModelFiles, and their total
            // size is written to the parent type's NotVersionedFileSize. Each version's call
            // overwrites that value.
            if (notVersionedFiles != null)
            {
                supportFile.AddRange((IEnumerable<IModelFile>)notVersionedFiles.FindAll((Predicate<IModelFile>)Helpers.Predicates.SearchForLangFile("lang_ind")));
                deviceType.VersionList.Add("*", supportFile);
                deviceType.ModelFiles.AddRange((IEnumerable<IModelFile>)supportFile);
                long num = 0;
                foreach (IModelFile modelFile in supportFile)
                    num += modelFile.Size;
                deviceType.Parent.NotVersionedFileSize = num;
            }
            return deviceType;
        }

        /// <summary>
        /// Exact, case-sensitive protocol match; any other protocol gets an empty string, which
        /// both derived constructors treat as an error.
        /// </summary>
        protected string GetProtocolNodeName(IType type)
        {
            if (type.Protocol.Equals("Courier"))
                return CourierNode;
            if (type.Protocol.Equals("IEC870-5-103"))
                return IECNode;
            if (type.Protocol.Equals("Modbus"))
                return ModbusNode;
            return string.Empty;
        }

        #endregion

        #region Creation and Sorting Tree
        /// <summary>
        /// Linear search by exact name; a new node created through CreateTreeElement is appended
        /// when none matches.
        /// </summary>
        public TreeElement GetOrCreateNodeByName(List<TreeElement> nodes, string name)
        {
            foreach (TreeElement treeElement in nodes)
            {
                if (treeElement.Name.Equals(name))
                    return treeElement;
            }
            TreeElement treeElement1 = this.CreateTreeElement(name);
            nodes.Add(treeElement1);
            return treeElement1;
        }

        /// <summary>
        /// Resets Counted so size accounting starts fresh for this type. Suppliers, description and
        /// item type are filled in only when the child already carries a Types list.
        /// </summary>
        public TreeElement CreateTypeNode(bool distinctVersions, List<string> selectedLanguages, IType type, TreeElement parentNode)
        {
            string name = TreeConverter.ConvertName(type.Name, type.Protocol);
            type.Counted = false;
            TreeElement childNode = parentNode.GetOrCreateChildNode(name);
            if (childNode.Types != null)
            {
                childNode.Types.Add(type);
                childNode.NodeType = TreeElementType.Item;
                childNode.Suppliers = this.GetSuppliers(type);
                childNode.Description = this.GetDescription(type);
            }
            this.SetLanguages(type, childNode, selectedLanguages);
            // Version expansion happens only when versions are distinguished and the type has at
            // least one version entry.
            if (distinctVersions && type.VersionList != null && type.VersionList.Count > 0)
            {
                // A version list whose only key is "*" holds support files and no real versions.
                // In that case the node's state is derived from those files and it is returned
                // without version children; all three protocol checks do the same thing.
                if (type.Protocol.Equals("Modbus") && type.VersionList.Count == 1 && type.VersionList.ContainsKey("*"))
                {
                    this.GetElementNodeStatus(type.VersionList["*"], ref childNode, selectedLanguages);
                    return childNode;
                }

                if (type.Protocol.Equals("Courier") && type.VersionList.Count == 1 && type.VersionList.ContainsKey("*"))
                {
                    this.GetElementNodeStatus(type.VersionList["*"], ref childNode, selectedLanguages);
                    return childNode;
                }
                else if (type.Protocol.Equals("IEC870-5-103") && type.VersionList.Count == 1 && type.VersionList.ContainsKey("*"))
                {
                    this.GetElementNodeStatus(type.VersionList["*"], ref childNode, selectedLanguages);
                    return childNode;
                }
                // For these three protocols the "*" files are shared by every version; other
                // protocols pass null, which CreateDeviceType and GetSuppliers accept.
                List<IModelFile> supportFiles = (List<IModelFile>)null;
                if (type.Protocol.Equals("Courier") && type.VersionList.ContainsKey("*"))
                    supportFiles = type.VersionList["*"];
                if (type.Protocol.Equals("IEC870-5-103") && type.VersionList.ContainsKey("*"))
                    supportFiles = type.VersionList["*"];
                if (type.Protocol.Equals("Modbus") && type.VersionList.ContainsKey("*"))
                    supportFiles = type.VersionList["*"];
                // From here the type node holds no types itself: each version child carries one
                // DeviceType, and NodeUnselected and NodeIndeterminate reach those through
                // Children.
                childNode.Types = (List<IType>)null;
                foreach (KeyValuePair<string, List<IModelFile>> version in type.VersionList)
                {
                    // Every key other than "*" becomes one version node.
                    if (!version.Key.Equals("*", StringComparison.InvariantCultureIgnoreCase) &&
                        !version.Key.Equals("*", StringComparison.InvariantCultureIgnoreCase) &&
                        !version.Key.Equals("*", StringComparison.InvariantCultureIgnoreCase))
                    {
                        DeviceType deviceType = this.CreateDeviceType(version.Key, version.Value, supportFiles, type, selectedLanguages);
                        TreeElement versionNode = this.CreateVersionNode(deviceType);
                        if (versionNode != null)
                        {
                            versionNode.Suppliers = this.GetSuppliers(version.Value, supportFiles);
                            versionNode.NodeType = TreeElementType.Subitem;
                            this.SetVersionLanguages(versionNode, deviceType, selectedLanguages);
                            // A type node with no selected language makes all its versions
                            // inactive, even when a version's own languages match.
                            if (!childNode.IsActive)
                                versionNode.IsActive = false;

                            // State priority: inactive gives SELECT_LANGUAGE. A CANNOT_INSTALL
                            // file in any language blocks the node and supplies the message. Next
                            // come a NEW_IN_SW_SUPPORT file in a selected language, then
                            // LICENCE_REQUIRED (raised to NEW_IN_SW_SUPPORT if SUPPORT_REQUIRED
                            // files also exist), then SUPPORT_REQUIRED. If nothing matches, the
                            // state is left unchanged. For example, one LICENCE_REQUIRED and one
                            // SUPPORT_REQUIRED file in "en" with en selected give
                            // NEW_IN_SW_SUPPORT.
                            if (addingMode)
                            {
                                if (!versionNode.IsActive)
                                {
                                    versionNode.State = DataModelStateEnum.SELECT_LANGUAGE;
                                }
                                else
                                {
                                    List<IModelFile> reqRightsFiles = version.Value.FindAll(Driver.Common.Predicates.ModelFileWithState(DataModelStateEnum.CANNOT_INSTALL));
                                    List<IModelFile> updateFiles = version.Value.FindAll(Driver.Common.Predicates.ModelFileWithState(DataModelStateEnum.NEW_IN_SW_SUPPORT)).FindAll(Driver.Common.Predicates.ModelFileHasAnyLanguageFromList(selectedLanguages));
                                    List<IModelFile> reqSupportFiles = version.Value.FindAll(Driver.Common.Predicates.ModelFileWithState(DataModelStateEnum.SUPPORT_REQUIRED)).FindAll(Driver.Common.Predicates.ModelFileHasAnyLanguageFromList(selectedLanguages));
                                    List<IModelFile> requiredRightsFiles = version.Value.FindAll(Driver.Common.Predicates.ModelFileWithState(DataModelStateEnum.LICENCE_REQUIRED)).FindAll(Driver.Common.Predicates.ModelFileHasAnyLanguageFromList(selectedLanguages));
                                    if (reqRightsFiles.Count > 0)
                                    {
                                        versionNode.State = DataModelStateEnum.CANNOT_INSTALL;
                                        versionNode.IsActive = false;
                                        versionNode.CannotInstallMessage = reqRightsFiles[0].CannotInstallMessage;
                                    }
                                    else if (updateFiles.Count > 0)
                                        versionNode.State = DataModelStateEnum.NEW_IN_SW_SUPPORT;
                                    else if (requiredRightsFiles.Count > 0)
                                    {
                                        if (reqSupportFiles.Count > 0)
                                            versionNode.State = DataModelStateEnum.NEW_IN_SW_SUPPORT;
                                        else
                                            versionNode.State = DataModelStateEnum.LICENCE_REQUIRED;
                                    }
                                    else if (reqSupportFiles.Count > 0)
                                        versionNode.State = DataModelStateEnum.SUPPORT_REQUIRED;
                                }

                            }
                            childNode.AddChild(versionNode);
                        }
                    }
                }
            }
            return childNode;
        }

        /// <summary>
        /// Applies the same priority as the adding-mode version branch, but to a type node without
        /// versions and regardless of adding mode. Here reqRightsFiles holds SUPPORT_REQUIRED files
        /// and reqSupportFiles holds LICENCE_REQUIRED ones, and only files in a selected language
        /// count for those states. CANNOT_INSTALL ends the method early, making the node inactive.
        /// </summary>
        private void GetElementNodeStatus(List<IModelFile> modelList, ref TreeElement typeNode, List<string> selectedLanguages)
        {
            List<IModelFile> cannotInstallFiles = modelList.FindAll(Driver.Common.Predicates.ModelFileWithState(DataModelStateEnum.CANNOT_INSTALL));
            if (cannotInstallFiles.Count > 0)
            {
                typeNode.State = DataModelStateEnum.CANNOT_INSTALL;
                typeNode.IsActive = false;
                typeNode.CannotInstallMessage = cannotInstallFiles[0].CannotInstallMessage;
                return;
            }
            List<IModelFile> reqRightsFiles = modelList.FindAll(Driver.Common.Predicates.ModelFileWithState(DataModelStateEnum.SUPPORT_REQUIRED)).FindAll(Driver.Common.Predicates.ModelFileHasAnyLanguageFromList(selectedLanguages));
            List<IModelFile> updateFiles = modelList.FindAll(Driver.Common.Predicates.ModelFileWithState(DataModelStateEnum.NEW_IN_SW_SUPPORT)).FindAll(Driver.Common.Predicates.ModelFileHasAnyLanguageFromList(selectedLanguages));
            List<IModelFile> reqSupportFiles = modelList.FindAll(Driver.Common.Predicates.ModelFileWithState(DataModelStateEnum.LICENCE_REQUIRED)).FindAll(Driver.Common.Predicates.ModelFileHasAnyLanguageFromList(selectedLanguages));

            if (updateFiles.Count > 0)
            {
                typeNode.State = DataModelStateEnum.NEW_IN_SW_SUPPORT;
            }
            else if (reqSupportFiles.Count > 0)
            {
                if (reqRightsFiles.Count > 0)
                {
                    typeNode.State = DataModelStateEnum.NEW_IN_SW_SUPPORT;
                }
                else
                {
                    typeNode.State = DataModelStateEnum.LICENCE_REQUIRED;
                }
            }
            else if (reqRightsFiles.Count > 0)
            {
                typeNode.State = DataModelStateEnum.SUPPORT_REQUIRED;
            }
        }

        /// <summary>
        /// Each top-level node sorts its own contents with the comparer, then the top-level list is
        /// reordered.
        /// </summary>
        public void Sort(IComparer<TreeElement> comparer)
        {
            foreach (TreeElement treeElement in tree)
                treeElement.Sort(comparer);
            tree.Sort(comparer);
        }
        /// <summary>
        /// Every node is bound to this model at creation.
        /// </summary>
        public TreeElement CreateTreeElement(string name)
        {
            return new TreeElement(name, this);
        }
        #endregion

        #region Availble/Selected Nodes Actions
        /// <summary>
        /// Carries the running size total after each change.
        /// </summary>
        public event EventHandler<SelectionSizeChangedEventsArgs> SelectedElementChanged;

        /// <summary>
        /// Ignores nodes already selected. Each type adds its SelectedSize once, and each parent
        /// adds its NotVersionedFileSize once, guarded by the Counted flags. For example, an
        /// uncounted type of size 100 with a parent of 40 raises the total by 140, and then
        /// checking a sibling node with the same type adds nothing. The event fires only for nodes
        /// holding types.
        /// </summary>
        public void NodeSelected(TreeElement node)
        {
            if (!selectedNodes.Contains(node))
            {
                selectedNodes.Add(node);
                if (node.Types != null && node.Types.Count > 0)
                {
                    UpdateSelections(node, true, deletingMode);
                    foreach (IType t in node.Types)
                    {
                        if (!t.Counted)
                        {
                            t.Counted = true;
                            size += t.SelectedSize;
                        }
                        if ((t.Parent != null) && !t.Parent.Counted)
                        {
                            t.Parent.Counted = true;
                            size += t.Parent.NotVersionedFileSize;
                        }
                    }
                    if (SelectedElementChanged != null)
                        SelectedElementChanged(this, new SelectionSizeChangedEventsArgs(size));
                }
            }
        }

        /// <summary>
        /// A type's size is subtracted only if no other selected sibling node holds the same type.
        /// For an item node with version children, a parent's non-versioned size is released once
        /// no checked version under this node or its siblings uses it. The event fires for every
        /// node that was selected.
        /// </summary>
        public void NodeUnselected(TreeElement node)
        {
            if (selectedNodes.Contains(node))
            {
                selectedNodes.Remove(node);
                if (node.Types != null && node.Types.Count > 0)
                {
                    foreach (IType t in node.Types)
                    {
                        bool counted = true;
                        if (node.SibilingNodes != null && node.SibilingNodes.Count > 0)
                        {
                            foreach (TreeElement sblz in node.SibilingNodes)
                            {
                                if (selectedNodes.Contains(sblz) && sblz.Types.Contains(t))
                                    counted = false;
                            }
                        }
                        if (counted)
                        {
                            size -= t.SelectedSize;
                            t.Counted = false;
                        }
                    }
                }
                if (node.NodeType == TreeElementType.Item && node.Children != null && node.Children.Count > 0)
                {
                    foreach (TreeElement vsn in node.Children)
                    {
                        foreach (IType t in vsn.Types)
                        {
                            if (t.Parent.Counted && !SelectedChildUseParent(node, t.Parent))
                            {
                                t.Parent.Counted = false;
                                size -= t.Parent.NotVersionedFileSize;
                            }
                        }
                    }
                }
                UpdateSelections(node, false, deletingMode);
                if (SelectedElementChanged != null)
                    SelectedElementChanged(this, new SelectionSizeChangedEventsArgs(size));
            }
        }


        /// <summary>
        /// flag selects or clears; selectAll (the deleting mode) toggles whole elements instead of
        /// languages. In language mode, each language in node.Languages is applied to every type
        /// not held by a selected sibling. The language-independent files join whenever any
        /// language succeeds, and clearing also deselects the element.
        /// </summary>
        public void UpdateSelections(TreeElement node, bool flag, bool selectAll)
        {
            if (node.Types != null && node.Types.Count > 0)
            {
                bool selected = false;
                if (selectAll)
                {
                    foreach (IType t in node.Types)
                    {
                        if (!SelectedSibilingExist(node, t))
                            ((IElement)t).Selected = flag;
                    }
                }
                else
                {
                    string[] languages = node.Languages.Split(new char[1] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                    foreach (string value in languages)
                    {
                        if (!string.IsNullOrEmpty(value))
                        {
                            foreach (IType t in node.Types)
                            {
                                if (!SelectedSibilingExist(node, t))
                                {
                                    if (t.SetLanguageSelected(flag, value))
                                        selected = true;
                                    else
                                    {
                                        // For IEC870-5-103, an English request that matches no
                                        // file selects German instead. With Languages "de en " and
                                        // a German-only type, both passes select German, and the
                                        // language-independent files follow.
                                        if (t.Protocol == "IEC870-5-103" && value.Equals("en") && t.SetLanguageSelected(flag, "de"))
                                            selected = true;
                                    }
                                }
                                //For IEC870-5-103 if file does not exist en->de
                            }
                        }
                    }
                    if (selected & flag)
                    {
                        foreach (IType t in node.Types)
                            t.SetLanguageSelected(flag, "lang_ind");
                    }
                    if (!flag)
                    {
                        foreach (IType t in node.Types)
                        {
                            if (!SelectedSibilingExist(node, t))
                            {
                                t.SetLanguageSelected(flag, "lang_ind");
                                ((IElement)t).Selected = false;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// True when a checked sibling node holds the same type; this keeps one node's change from
        /// undoing a shared type chosen through another node.
        /// </summary>
        private bool SelectedSibilingExist(TreeElement node, IType type)
        {
            if (node.SibilingNodes != null && node.SibilingNodes.Count > 0)
            {
                foreach (TreeElement sblz in node.SibilingNodes)
                {
                    if (selectedNodes.Contains(sblz) && sblz.Types.Contains(type))
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Fills the list passed in: each top-level node appends its checked types.
        /// </summary>
        public void GetCheckedModels(List<IType> list)
        {
            if (list == null)
                list = new List<IType>();
            foreach (TreeElement node in tree)
                node.GetCheckedNodes(list);
        }

        #endregion

        #region Selecting Parent Node
        /// <summary>
        /// Records a partially checked item node as selected. For each active version child, it
        /// releases the parent's non-versioned size when no checked version under this node or its
        /// siblings still uses that parent. The total only decreases here, and no event is raised.
        /// </summary>
        public void NodeIndeterminate(TreeElement node)
        {
            if (node.NodeType == TreeElementType.Item && node.Children != null && node.Children.Count > 0)
            {
                if (!selectedNodes.Contains(node))
                    selectedNodes.Add(node);
                foreach (TreeElement vsn in node.Children)
                {
                    if (vsn.IsActive)
                    {
                        foreach (IType t in vsn.Types)
                        {
                            if (t.Parent.Counted && !SelectedChildUseParent(node, t.Parent))
                            {
                                t.Parent.Counted = false;
                                size -= t.Parent.NotVersionedFileSize;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Checks this node's checked children first and returns as soon as one matches, then the
        /// checked children of every sibling node. It requires non-null Children on the node and
        /// its siblings, and a non-null SibilingNodes list.
        /// </summary>
        public bool SelectedChildUseParent(TreeElement node, IType parent)
        {
            bool flag = false;
            for (int i = 0; i < node.Children.Count; i++)
            {
                if (node.Children[i].IsSelected == System.Windows.Forms.CheckState.Checked)
                {
                    for (int j = 0; j < node.Children[i].Types.Count; j++)
                    {
                        if (node.Children[i].Types[j].Parent.Equals(parent))
                            flag = true;
                    }
                }
            }
            if (flag)
                return flag;
            foreach (TreeElement sblz in node.SibilingNodes)
            {
                for (int i = 0; i < sblz.Children.Count; i++)
                {
                    if (sblz.Children[i].IsSelected == System.Windows.Forms.CheckState.Checked)
                    {
                        for (int j = 0; j < sblz.Children[i].Types.Count; j++)
                        {
                            if (sblz.Children[i].Types[j].Parent.Equals(parent))
                                flag = true;
                        }
                    }
                }
            }
            return flag;
        }
        #endregion

        #region INeedUpdatedInformation
        /// <summary>
        /// Plain flag; members here only get and set it.
        /// </summary>
        private bool needToRefreshParentNodes = false;

        public bool NeedToRefreshParentNodes
        {
            get { return needToRefreshParentNodes; }
            set { needToRefreshParentNodes = value; }
        }
        #endregion

        #region Private Variables

        /// <summary>
        /// Passed to UpdateSelections as selectAll, so deleting mode toggles whole elements rather
        /// than single languages.
        /// </summary>
        private bool deletingMode = false;
        /// <summary>
        /// Running total changed by NodeSelected, NodeUnselected and NodeIndeterminate; it starts
        /// at zero for each model.
        /// </summary>
        private long size = 0;
        /// <summary>
        /// Read by CreateTypeNode, so derived constructors set it before building nodes.
        /// </summary>
        protected bool addingMode = false;
        #endregion

        #region Constructor
        /// <summary>
        /// Creates empty node and selection lists for the derived constructors to fill.
        /// </summary>
        protected DMAbstractModel(bool deletingMode)
        {
            this.deletingMode = deletingMode;
            tree = new List<TreeElement>();
            selectedNodes = new List<TreeElement>();
        }
        #endregion
    }
}

/*
 * Builds a checkable tree of device types in three levels: group, then protocol family, then type.
 * The constructor walks the element list and drops types that fail the language filter or that
 * ModbusProtocolServices.IsRequired reports. For each group a type belongs to, it finds or creates
 * a top-level group node and a protocol child under it, and builds the type node with the
 * inherited CreateTypeNode. Types without groups go under a localized "Others" group. The type
 * nodes made for one type in different groups are cross-linked as siblings, so the base class's
 * selection and size accounting treat them as one type; the whole tree is sorted last.
 */
using System;
using System.Collections.Generic;
using System.Text;
using TORVATRA.TLV.Models;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;
using Melrovex.Globalization;
using TORVATRA.Helpers;
using TORVATRA.TreeMap;

namespace TORVATRA.TLVModels
{
    /// <summary>
    /// Class that represent the tree model used in module and system category.
    /// </summary>
    public class CategoryViewModel : DMAbstractModel 
    {
        /// <summary>
        /// 2 Create a model tree from a list of devices supported and the selected languages
        /// </summary>
        /// <param name="list"></param>
        /// <param name="distinctVersions"></param>
        /// <param name="selectedLanguages"></param>
        /// <param name="hideLanguage"></param>
        /// <param name="deletingMode"></param>
        public CategoryViewModel(List<IElement> list, bool distinctVersions, List<string> selectedLanguages, bool hideLanguage, bool deletingMode)
            : this(list,distinctVersions,selectedLanguages,hideLanguage,deletingMode,false)
        {
        }
       
        public CategoryViewModel(List<IElement> list, bool distinctVersions, List<string> selectedLanguages,
            bool hideLanguage, bool deletingMode,bool addingMode)
            : base(deletingMode)
        {
            // Must be set before any CreateTypeNode call, because that method reads addingMode to
            // assign install states to version nodes.
            this.addingMode = addingMode;
            // The foreach cast requires every element to implement IType; its Selected flag is
            // cleared so the new tree starts with nothing chosen.
            foreach (IType v in list)
            {
                ((IElement)v).Selected = false;
                bool visible = true;
                // The filter applies only when distinctVersions and hideLanguage are both true:
                // the type stays visible if any selected language is among its available
                // languages. For example, selected {en, fr} with a type offering {de, en} is
                // visible, while a type offering only {de} is hidden. An empty selection hides
                // every type.
                if (distinctVersions & hideLanguage)
                {
                    visible = false;
                    foreach (string lang in selectedLanguages)
                    {
                        if (v.AvalibleLanguagesAsReadOnlyStrings.Contains(lang))
                        {
                            visible = true;
                            break;
                        }
                    }
                }
                if (visible && !ModbusProtocolServices.IsRequired(v))
                {
                    if (v.GroupList!=null && v.GroupList.Count > 0)
                    {
                        // Holds this type's node from each of its groups so they can be linked to
                        // each other once all groups are built.
                        List<TreeElement> groupTypesNode = new List<TreeElement>();
                        foreach (TORVATRA.Driver.Element.GroupDescription group in v.GroupList.AsReadOnly())
                        {
                            TreeElement groupNode = CreateGroupNode(v, group.Group, group.Description, distinctVersions);
                            TreeElement gn = null;
                            // An unknown protocol yields an empty name, and the exception aborts
                            // building the whole tree.
                            string nodeName = GetProtocolNodeName(v);
                            if (string.IsNullOrEmpty(nodeName))
                                throw new Exception("Node name must be set !");

                            gn = groupNode.GetOrCreateChildNode(nodeName);
                            TreeElement typeNode = CreateTypeNode(distinctVersions, selectedLanguages, v, gn);
                            // In deleting mode, a type node that SetLanguages left inactive (none
                            // of its languages selected) is forced active and flagged
                            // UPDATE_AVAILABLE, so it can still be checked.
                            if (deletingMode)
                            {
                                if (typeNode.IsActive == false)
                                {
                                    typeNode.IsActive = true;
                                    typeNode.State = DataModelStateEnum.UPDATE_AVAILABLE;
                                }
                            }
                            groupTypesNode.Add(typeNode);
                        }
                        // Pairwise linking: with n groups, each type node gets the other n-1 as
                        // siblings. A type in groups A, B and C gives A's node the siblings B and
                        // C. Each version child is linked to the child of the other node matched
                        // by IsTreeElementEquals.
                        for (int i = 0; i < groupTypesNode.Count; i++)
                        {
                            for (int j = 0; j < groupTypesNode.Count; j++)
                            {
                                if (i != j)
                                {
                                    groupTypesNode[j].SibilingNodes.Add(groupTypesNode[i]);
                                    if (groupTypesNode[j].Children != null && groupTypesNode[j].Children.Count>0)
                                    {
                                        for (int x = 0; x < groupTypesNode[j].Children.Count; x++)
                                        {
                                            groupTypesNode[j].Children[x].SibilingNodes.Add(groupTypesNode[i].Children.Find(Helpers.Predicates.IsTreeElementEquals(groupTypesNode[j].Children[x])));
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // A type without groups appears once, so it needs no sibling links.
                        TreeElement groupNode = CreateGroupNode(v, LanguageResources.GetString("Others"), string.Empty, distinctVersions);
                        TreeElement gn = null;
                        string nodeName = GetProtocolNodeName(v);
                        if (string.IsNullOrEmpty(nodeName))
                            throw new Exception("Node name must be set !");

                        gn = groupNode.GetOrCreateChildNode(nodeName);
                        TreeElement typeNode=CreateTypeNode(distinctVersions, selectedLanguages, v, gn);
                        if (deletingMode)
                        {
                            if (typeNode.IsActive == false)
                            {
                                typeNode.IsActive = true;
                                typeNode.State = DataModelStateEnum.UPDATE_AVAILABLE;
                            }
                        }
                    }
                }
            }
            // Runs after every type is placed, so both the group order and each group's contents
            // are ordered by the sorter.
            Sort(new TLV.Models.TreeElementsSorter());
        }

        #region private method
        /// <summary>
        /// Finds a top-level node by exact, case-sensitive name with a linear scan, and appends a
        /// new node bound to this model when none matches.
        /// </summary>
        private TreeElement CreateGroupNode(IType type, string groupName, string groupDesc, bool distinctVersions)
        {
            TreeElement result = null;
            foreach (TreeElement treeElement in tree)
            {
                if (treeElement.Name.Equals(groupName))
                {
                    result = treeElement;
                    break;
                }
            }
            if (result == null)
            {
                result = new TreeElement(groupName, this);
                tree.Add(result);
            }
            return result;    
        }
        #endregion
    }
}

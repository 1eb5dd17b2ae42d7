/*
 * Builds a two-level tree of device types: protocol family nodes with each visible type directly
 * beneath, and no group level. Types failing the language filter, or reported by
 * ModbusProtocolServices.IsRequired, are skipped. Each remaining type node is built with the
 * inherited CreateTypeNode and is never linked to siblings, so no type is shared across nodes. The
 * tree is sorted after all types are placed.
 */
using System;
using System.Collections.Generic;
using TORVATRA.TLV.Models;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;
using TORVATRA.TreeMap;

namespace TORVATRA.TLVModels
{
    public class ModelViewModel : DMAbstractModel
    {
        /// <summary>
        /// Create a model tree from a list of device with distinctVersions and selectedLanguages
        /// </summary>
        /// <param name="list"></param>
        /// <param name="distinctVersions"></param>
        /// <param name="selectedLanguages"></param>
        /// <param name="hideLanguage"></param>
        /// <param name="deletingMode"></param>
        public ModelViewModel(List<IElement> list, bool distinctVersions, List<string> selectedLanguages, 
            bool hideLanguage, bool deletingMode)
            : this(list,distinctVersions,selectedLanguages,hideLanguage,deletingMode,false)
        {
        }

        public ModelViewModel(List<IElement> list, bool distinctVersions, List<string> selectedLanguages,
            bool hideLanguage, bool deletingMode,bool addingMode)
            : base(deletingMode)
        {
            // Set before CreateTypeNode runs, because that method reads it to assign version
            // states.
            this.addingMode = addingMode;
            foreach (IType type in list)
            {
                ((IElement)type).Selected = false;
                bool visible = true;
                // Applies only when both flags are true: the type is kept if any selected language
                // is available for it, and an empty selection hides every type.
                if (distinctVersions & hideLanguage)
                {
                    visible = false;
                    foreach (string lang in selectedLanguages)
                    {
                        if (type.AvalibleLanguagesAsReadOnlyStrings.Contains(lang))
                        {
                            visible = true;
                            break;
                        }
                    }
                }
                if (visible && !ModbusProtocolServices.IsRequired(type))
                {
                    TreeElement gn = null;
                    string nodeName = GetProtocolNodeName(type);
                    // An unsupported protocol stops the whole build.
                    if (string.IsNullOrEmpty(nodeName))
                        throw new ArgumentNullException("nodeName");


                    // Protocol nodes sit at the top level and are reused by name, so all types of
                    // one protocol share a node.
                    gn = GetOrCreateNodeByName(tree, nodeName);
                    TreeElement typeNode=CreateTypeNode(distinctVersions, selectedLanguages, type, gn);
                    // In deleting mode, a type node with no selected language is forced active and
                    // flagged UPDATE_AVAILABLE, so it can still be checked.
                    if (deletingMode)
                    #region test
                    {
                        if (typeNode.IsActive == false)
                        {
                            typeNode.IsActive = true;
                            typeNode.State = DataModelStateEnum.UPDATE_AVAILABLE;
                        }
                    }
                    #endregion

                }
            }
            Sort(new TLV.Models.TreeElementsSorter());
        }
    }
}    

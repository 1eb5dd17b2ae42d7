using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Classe DataTypeTemplates/DOType du SCL.
    /// </summary>
    public class DOType : SclElement
    {
        /// <summary>
        /// Set only after construction in CreateAndAddToList. The Add/Remove/Get methods fail while
        /// these are null.
        /// </summary>
        private List<SclElement> Texts;
        private List<SclElement> Privates;
        private List<SclElement> SDOs;
        private List<SclElement> DAs;

        /// <summary>
        /// Récupérer la valeur de l'élément.
        /// </summary>
        public string GetValue() => GetXElement().Value;
        /// <summary>
        /// Affecter une valeur à l'élément.
        /// </summary>
        public void SetValue(string s)
        {
            // Passes through EChange so the change is tracked and undoable as a set.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Attribut cdc.
        /// </summary>
        public string SclAcdc
        {
            // The getter returns the attribute as stored in the XML node.
            get { return GetAttribute(SclDef.SCL_A_cdc); }
            set { SetAttribute(SclDef.SCL_A_cdc, value); }
        }
        /// <summary>
        /// Attribut desc.
        /// </summary>
        public string SclAdesc
        {
            get { return GetAttribute(SclDef.SCL_A_desc); }
            set { SetAttribute(SclDef.SCL_A_desc, value); }
        }
        /// <summary>
        /// Attribut id.
        /// </summary>
        public string SclAid
        {
            get { return GetAttribute(SclDef.SCL_A_id); }
            set { SetAttribute(SclDef.SCL_A_id, value); }
        }
        /// <summary>
        /// Attribut iedType.
        /// </summary>
        public string SclAiedType
        {
            get { return GetAttribute(SclDef.SCL_A_iedType); }
            set { SetAttribute(SclDef.SCL_A_iedType, value); }
        }

        /// <summary>
        /// Récupérer l'élément parent DataTypeTemplates de cet élément.
        /// </summary>
        /// <returns>Elément parent DataTypeTemplates</returns>
        public DataTypeTemplates GetDataTypeTemplates() => this.GetParent() as DataTypeTemplates;
        /// <summary>
        /// Ajouter un élément à la liste des Text et à la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // createXElement is true so the node is also written into the file at the requested
            // position.
            return Text.CreateAndAddToList(this, node, this.Texts, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Supprimer un élément de la liste des Text et de la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public new XElement RemoveText(Text text)
        {
            // The list is updated before RemoveChild updates the parent link and detaches the XML
            // node.
            this.Texts.Remove(text);
            // The value is not used.
            SclElement parent = GetParent();
            return this.RemoveChild(text);
        }
        /// <summary>
        /// Ajouter un élément à la liste des Private et à la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, this.Privates, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Supprimer un élément de la liste des Private et de la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public new XElement RemovePrivate(Private @private)
        {
            this.Privates.Remove(@private);
            SclElement parent = GetParent();
            return this.RemoveChild(@private);
        }
        /// <summary>
        /// Ajouter un élément à la liste des SDO et à la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public SDO AddSDO(XElement node, SDO reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return SDO.CreateAndAddToList(this, node, this.SDOs, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Supprimer un élément de la liste des SDO et de la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public new XElement RemoveSDO(SDO sDO)
        {
            this.SDOs.Remove(sDO);
            SclElement parent = GetParent();
            return this.RemoveChild(sDO);
        }
        /// <summary>
        /// Ajouter un élément à la liste des DA et à la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public DA AddDA(XElement node, DA reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return DA.CreateAndAddToList(this, node, this.DAs, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Supprimer un élément de la liste des DA et de la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public new XElement RemoveDA(DA dA)
        {
            // If dA is not in the list, List.Remove returns false and RemoveChild is still called.
            this.DAs.Remove(dA);
            SclElement parent = GetParent();
            return this.RemoveChild(dA);
        }
        /// <summary>
        /// Récupérer l'élément Text dans la liste des Text.
        /// </summary>
        /// <returns>Elément Text, null si absent.</returns>
        public Text GetText()
        {
            // A single Text is expected; zero or several both give null.
            return this.Texts.Count == 1 ? this.Texts.First() as Text : null;
        }
        /// <summary>
        /// Récupérer les éléments Private dans la liste des Private.
        /// </summary>
        /// <returns>Liste des éléments Private, null si absent.</returns>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // A fresh read-only copy each call, never null; an empty result means no Private
            // child.
            List<Private> itemElements = new List<Private>();
            foreach (var element in Privates)
            {
                itemElements.Add(element as Private);
            }
            return itemElements.AsReadOnly();
        }
        /// <summary>
        /// Récupérer les éléments SDO dans la liste des SDO.
        /// </summary>
        /// <returns>Liste des éléments SDO, null si absent.</returns>
        public ReadOnlyCollection<SDO> GetSDOs()
        {
            List<SDO> itemElements = new List<SDO>();
            // Each call allocates a new list, so callers looping repeatedly should cache the
            // result.
            foreach (var element in SDOs)
            {
                itemElements.Add(element as SDO);
            }
            return itemElements.AsReadOnly();
        }
        /// <summary>
        /// Récupérer les éléments DA dans la liste des DA.
        /// </summary>
        /// <returns>Liste des éléments DA, null si absent.</returns>
        public ReadOnlyCollection<DA> GetDAs()
        {
            List<DA> itemElements = new List<DA>();
            foreach (var element in DAs)
            {
                itemElements.Add(element as DA);
            }
            return itemElements.AsReadOnly();
        }
        /// <summary>
        /// Dupliquer cet élément DOType dans son parent DataTypeTemplates.
        /// </summary>
        /// <param name="reference">Elément DOType de référence pour un ajout à la position référénce.</param>
        /// <param name="positionReference">Position de l'ajout par rapport à l'élément de référence (avant, après).</param>
        /// <returns>L'élément DOType dupliqué.</returns>
        public DOType Duplicate(SclElement sclElement = null, DOType reference = null, SclPosition positionReference = SclPosition.After)
        {
            DOType copy = null;
            // sclElement selects the target list; the copy goes under that same element.
            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var dOTypes = parent.GetList(SclDef.SCL_E_DOType);
                if (dOTypes != null)
                {
                    // The deep copy includes the SDO and DA subtrees, which are then loaded as new
                    // objects.
                    var xel = new XElement(this.GetXElement());
                    if (xel != null)
                    {
                        // Null if the parent or its DOType list is missing.
                        copy = DOType.CreateAndAddToList(parent, xel, dOTypes, true, reference, positionReference);
                    }
                }
            }
            return copy;
        }

        /// <summary>
        /// Constructeur d'un nouvel élément.
        /// </summary>
        public DOType(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, DOType reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // Registration needs the parent, which the base constructor has already set.
            if (parent != null) GetParent().AddChild(this);
            this.OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Créer un nouvel élément DOType et l'ajouter à la liste.
        /// </summary>
        /// <returns>Le nouvel élément DOType créé.</returns>
        public static DOType CreateAndAddToList(SclElement parent, XElement node, List<SclElement> dOTypes = null, bool createXElement = false, DOType reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            DOType addedElement = null;
            // elementMng is used only when there is no parent.
            SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // Four definitions, cdc, desc, id and iedType, in this order; any failure
                    // leaves addedElement null.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_cdc, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_id, true, null);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_iedType, true, null);
                                if (sclAttributeDefinition != null)
                                {
                                    sclAttributeDefinitions.Add(sclAttributeDefinition);
                                    // création de l'élément typé
                                    addedElement = new DOType(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped: referenceNoTyped);
                                    // ajout en liste
                                    if (addedElement != null)
                                    {
                                        // When the list is null the element is still created and
                                        // its children loaded, but it is not listed.
                                        if (dOTypes != null) // ajout en liste dans la collection globale
                                        {
                                            if (reference != null) // un élément de référence a été défini
                                            {
                                                // A missing reference makes IndexOf return -1, which
                                                // leaves the element out of the list.
                                                int index = dOTypes.IndexOf(reference);
                                                if (index != -1)
                                                {
                                                    // After shifts the slot past the reference; Before
                                                    // uses the reference's own index.
                                                    if (positionReference == SclPosition.After) index++;
                                                    dOTypes.Insert(index, addedElement);
                                                }
                                            }
                                            else if (positionReference == SclPosition.After)
                                            {
                                                dOTypes.Add(addedElement); // ajouter à la fin de la liste
                                            }
                                            else if (positionReference == SclPosition.Before)
                                            {
                                                dOTypes.Insert(0, addedElement); // ajouter au début de la liste
                                            }
                                        }
                                        // ajouter les éléments libres
                                        addedElement.Texts = Text.LoadAndCreateList(node, addedElement);
                                        // The child lists are loaded from the node after the
                                        // element exists, since each child takes addedElement as
                                        // its parent.
                                        addedElement.Privates = Private.LoadAndCreateList(node, addedElement);
                                        addedElement.SDOs = SDO.LoadAndCreateList(node, addedElement);
                                        addedElement.DAs = DA.LoadAndCreateList(node, addedElement);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return addedElement;
        }
        /// <summary>
        /// Déclarer le noeud DOType dans SclElement et charger en mémoire (non supprimé si remove).
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> elements = null;
            if (parentElement != null)
            {
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DOType);
                elements = new List<SclElement>();
                // The last two flags are false, as for DAType, unlike the Services children which
                // pass true.
                parentItem.DeclareElement(SclDef.SCL_E_DOType, elements, false, false); // ne pas pouvoir supprimer ou créer à partir du DO dont il hérite
                foreach (var itemElement in nodes)
                {
                    // DOType nodes are loaded in file order, each with its children.
                    DOType.CreateAndAddToList(parentItem, itemElement, elements);
                }
            }
            return elements;
        }
    }
}

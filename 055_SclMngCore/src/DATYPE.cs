using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Classe DataTypeTemplates/DAType du SCL.
    /// </summary>
    public class DAType : SclElement
    {
        /// <summary>
        /// These child lists are assigned in CreateAndAddToList only after construction, so they
        /// are null during the constructor and OnCreated.
        /// </summary>
        private List<SclElement> Texts;
        private List<SclElement> Privates;
        private List<SclElement> BDAs;
        private List<SclElement> ProtNss;

        /// <summary>
        /// Récupérer la valeur de l'élément.
        /// </summary>
        public string GetValue() => GetXElement().Value;
        /// <summary>
        /// Affecter une valeur à l'élément.
        /// </summary>
        public void SetValue(string s)
        {
            // Routed through EChange so the value edit is recorded by change tracking.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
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
            // id is read from the attribute on every call, not cached in this object.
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
            // Fails if Texts is still null, that is, if the element was not built through
            // CreateAndAddToList.
            return Text.CreateAndAddToList(this, node, this.Texts, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Supprimer un élément de la liste des Text et de la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public new XElement RemoveText(Text text)
        {
            // The in-memory list is updated first, then RemoveChild handles the parent link and
            // the XML node; the detached XElement is returned.
            this.Texts.Remove(text);
            // The parent is fetched but not used.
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
        /// Ajouter un élément à la liste des BDA et à la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public BDA AddBDA(XElement node, BDA reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return BDA.CreateAndAddToList(this, node, this.BDAs, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Supprimer un élément de la liste des BDA et de la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public new XElement RemoveBDA(BDA bDA)
        {
            this.BDAs.Remove(bDA);
            SclElement parent = GetParent();
            return this.RemoveChild(bDA);
        }
        /// <summary>
        /// Ajouter un élément à la liste des ProtNs et à la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public ProtNs AddProtNs(XElement node, ProtNs reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return ProtNs.CreateAndAddToList(this, node, this.ProtNss, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Supprimer un élément de la liste des ProtNs et de la liste interne en modifiant également le fichier SCL.
        /// </summary>
        public new XElement RemoveProtNs(ProtNs protNs)
        {
            this.ProtNss.Remove(protNs);
            SclElement parent = GetParent();
            return this.RemoveChild(protNs);
        }
        /// <summary>
        /// Récupérer l'élément Text dans la liste des Text.
        /// </summary>
        /// <returns>Elément Text, null si absent.</returns>
        public Text GetText()
        {
            // Returns null both when there is no Text and when there is more than one, so a
            // duplicate Text cannot be told apart from a missing one.
            return this.Texts.Count == 1 ? this.Texts.First() as Text : null;
        }
        /// <summary>
        /// Récupérer les éléments Private dans la liste des Private.
        /// </summary>
        /// <returns>Liste des éléments Private, null si absent.</returns>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // Builds a new read-only snapshot, so later adds and removes do not show in a
            // collection already returned. The result is never null; an empty list means no
            // Private.
            List<Private> itemElements = new List<Private>();
            foreach (var element in Privates)
            {
                // The as-cast gives a null entry if the list holds an element of another type.
                itemElements.Add(element as Private);
            }
            return itemElements.AsReadOnly();
        }
        /// <summary>
        /// Récupérer les éléments BDA dans la liste des BDA.
        /// </summary>
        /// <returns>Liste des éléments BDA, null si absent.</returns>
        public ReadOnlyCollection<BDA> GetBDAs()
        {
            List<BDA> itemElements = new List<BDA>();
            foreach (var element in BDAs)
            {
                itemElements.Add(element as BDA);
            }
            return itemElements.AsReadOnly();
        }
        /// <summary>
        /// Récupérer les éléments ProtNs dans la liste des ProtNs.
        /// </summary>
        /// <returns>Liste des éléments ProtNs, null si absent.</returns>
        public ReadOnlyCollection<ProtNs> GetProtNss()
        {
            List<ProtNs> itemElements = new List<ProtNs>();
            foreach (var element in ProtNss)
            {
                itemElements.Add(element as ProtNs);
            }
            return itemElements.AsReadOnly();
        }
        /// <summary>
        /// Dupliquer cet élément DAType dans son parent DataTypeTemplates.
        /// </summary>
        /// <param name="reference">Elément DAType de référence pour un ajout à la position référénce.</param>
        /// <param name="positionReference">Position de l'ajout par rapport à l'élément de référence (avant, après).</param>
        /// <returns>L'élément DAType dupliqué.</returns>
        public DAType Duplicate(SclElement sclElement = null, DAType reference = null, SclPosition positionReference = SclPosition.After)
        {
            DAType copy = null;
            // sclElement chooses the target list; the copy is created under that same element.
            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var dATypes = parent.GetList(SclDef.SCL_E_DAType);
                if (dATypes != null)
                {
                    // Deep copy, so the copied children are loaded as new objects by
                    // CreateAndAddToList.
                    var xel = new XElement(this.GetXElement());
                    if (xel != null)
                    {
                        // createXElement is true, so the copy is inserted into the file.
                        copy = DAType.CreateAndAddToList(parent, xel, dATypes, true, reference, positionReference);
                    }
                }
            }
            return copy;
        }

        /// <summary>
        /// Constructeur d'un nouvel élément.
        /// </summary>
        public DAType(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, DAType reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // Runs after base construction, which sets the parent.
            if (parent != null) GetParent().AddChild(this);
            this.OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Créer un nouvel élément DAType et l'ajouter à la liste.
        /// </summary>
        /// <returns>Le nouvel élément DAType créé.</returns>
        public static DAType CreateAndAddToList(SclElement parent, XElement node, List<SclElement> dATypes = null, bool createXElement = false, DAType reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            DAType addedElement = null;
            SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // The definitions desc, id and iedType must all be created before the element
                    // is built.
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
                                addedElement = new DAType(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped: referenceNoTyped);
                                // ajout en liste
                                if (addedElement != null)
                                {
                                    // A null list is allowed; the element is still created and its
                                    // children loaded, but it is not listed.
                                    if (dATypes != null) // ajout en liste dans la collection globale
                                    {
                                        if (reference != null) // un élément de référence a été défini
                                        {
                                            // A reference that is not in the list leaves the new
                                            // element unlisted, but its children are still loaded.
                                            int index = dATypes.IndexOf(reference);
                                            if (index != -1)
                                            {
                                                // With the reference at index 0, After inserts at 1
                                                // and Before inserts at 0.
                                                if (positionReference == SclPosition.After) index++;
                                                dATypes.Insert(index, addedElement);
                                            }
                                        }
                                        else if (positionReference == SclPosition.After)
                                        {
                                            dATypes.Add(addedElement); // ajouter à la fin de la liste
                                        }
                                        else if (positionReference == SclPosition.Before)
                                        {
                                            dATypes.Insert(0, addedElement); // ajouter au début de la liste
                                        }
                                    }
                                    // ajouter les éléments libres
                                    addedElement.Texts = Text.LoadAndCreateList(node, addedElement);
                                    // Children are loaded after the element is listed, with the
                                    // node as their source; all four lists are set, each empty
                                    // when there are no matching nodes.
                                    addedElement.Privates = Private.LoadAndCreateList(node, addedElement);
                                    addedElement.BDAs = BDA.LoadAndCreateList(node, addedElement);
                                    addedElement.ProtNss = ProtNs.LoadAndCreateList(node, addedElement);
                                }
                            }
                        }
                    }
                }
            }
            return addedElement;
        }
        /// <summary>
        /// Déclarer le noeud DAType dans SclElement et charger en mémoire (non supprimé si remove).
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> elements = null;
            if (parentElement != null)
            {
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DAType);
                elements = new List<SclElement>();
                // The last two flags are false here, unlike
                // ConfReportControl/ConfSG/DataObjectDirectory which pass true, so DAType does not
                // share their create/remove rule.
                parentItem.DeclareElement(SclDef.SCL_E_DAType, elements, false, false); // ne pas pouvoir supprimer ou créer à partir du DA dont il hérite
                foreach (var itemElement in nodes)
                {
                    // Every DAType node is loaded in file order, with each one's subtree loaded
                    // recursively.
                    DAType.CreateAndAddToList(parentItem, itemElement, elements);
                }
            }
            return elements;
        }
    }
}

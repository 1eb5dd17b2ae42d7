using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Classe Services/SettingGroups/ConfSG du SCL.
    /// </summary>
    public class ConfSG : SclElement
    {
        /// <summary>
        /// Récupérer la valeur de l'élément.
        /// </summary>
        public string GetValue() => GetXElement().Value;
        /// <summary>
        /// Affecter une valeur à l'élément.
        /// </summary>
        public void SetValue(string s)
        {
            // The value change goes through EChange so it is recorded by change tracking.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Attribut resvTms.
        /// </summary>
        public string SclAresvTms
        {
            get { return GetAttribute(SclDef.SCL_A_resvTms); }
            // Uses SetAttribute rather than the XElement API so the file and change tracking stay
            // in sync.
            set { SetAttribute(SclDef.SCL_A_resvTms, value); }
        }

        /// <summary>
        /// Récupérer l'élément parent SettingGroups de cet élément.
        /// </summary>
        /// <returns>Elément parent SettingGroups</returns>
        public SettingGroups GetSettingGroups() => GetParent() as SettingGroups;
        /// <summary>
        /// Dupliquer cet élément ConfSG dans son parent SettingGroups.
        /// </summary>
        /// <param name="reference">Elément ConfSG de référence pour un ajout à la position référénce.</param>
        /// <param name="positionReference">Position de l'ajout par rapport à l'élément de référence (avant, après).</param>
        /// <returns>L'élément ConfSG dupliqué.</returns>
        public ConfSG Duplicate(SclElement sclElement = null, ConfSG reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            ConfSG copy = null;
            // sclElement chooses which list is searched; the copy is created under that same
            // element.
            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var confSGs = parent.GetList(SclDef.SCL_E_ConfSG);
                if (confSGs != null)
                {
                    // Deep copy of the source node, including its attributes and any children.
                    var xel = new XElement(this.GetXElement());
                    if (xel != null)
                    {
                        // Returns null if the parent or its ConfSG list is missing.
                        copy = ConfSG.CreateAndAddToList(parent, xel, confSGs, true, reference, positionReference);
                    }
                }
            }
            return copy;
        }

        /// <summary>
        /// Constructeur d'un nouvel élément.
        /// </summary>
        public ConfSG(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ConfSG reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // Must run after base construction, which sets the parent returned by GetParent().
            if (parent != null) GetParent().AddChild(this);
            this.OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Créer un nouvel élément ConfSG et l'ajouter à la liste.
        /// </summary>
        /// <returns>Le nouvel élément ConfSG créé.</returns>
        public static ConfSG CreateAndAddToList(SclElement parent, XElement node, List<SclElement> confSGs = null, bool createXElement = false, ConfSG reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ConfSG addedElement = null;
            // A parent's manager takes precedence over elementMng; with neither, the method
            // returns null.
            SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // resvTms is the only attribute defined; if its definition fails, no element
                    // is created.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_resvTms, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        // création de l'élément typé
                        addedElement = new ConfSG(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped: referenceNoTyped);
                        // ajout en liste
                        if (addedElement != null && confSGs != null)
                        {
                            if (reference != null) // un élément de référence a été défini
                            {
                                // If the reference is not in the list, the element exists but is
                                // not listed.
                                int index = confSGs.IndexOf(reference);
                                if (index != -1)
                                {
                                    // Before keeps the reference index, so the new element goes in
                                    // front of the reference.
                                    if (positionReference == SclPosition.After) index++;
                                    confSGs.Insert(index, addedElement);
                                }
                            }
                            else if (positionReference == SclPosition.After)
                            {
                                confSGs.Add(addedElement); // ajouter à la fin de la liste
                            }
                            else if (positionReference == SclPosition.Before)
                            {
                                confSGs.Insert(0, addedElement); // ajouter au début de la liste
                            }
                        }
                    }
                }
            }
            return addedElement;
        }
        /// <summary>
        /// Déclarer le noeud ConfSG dans SclElement et charger en mémoire (non supprimé si remove).
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> elements = null;
            if (parentElement != null)
            {
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ConfSG);
                elements = new List<SclElement>();
                // Declared before loading so the parent can find this list, through GetList for
                // example, even when no node is present.
                parentItem.DeclareElement(SclDef.SCL_E_ConfSG, elements, false, true);
                foreach (var itemElement in nodes)
                {
                    ConfSG.CreateAndAddToList(parentItem, itemElement, elements);
                }
            }
            return elements;
        }
    }
}

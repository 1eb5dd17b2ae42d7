using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Classe Services/DataObjectDirectory du SCL.
    /// </summary>
    public class DataObjectDirectory : SclElement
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
            // Goes through EChange so the value edit is tracked.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }


        /// <summary>
        /// Récupérer l'élément parent Services de cet élément.
        /// </summary>
        /// <returns>Elément parent Services</returns>
        public Services GetServices() => GetParent() as Services;
        /// <summary>
        /// Dupliquer cet élément DataObjectDirectory dans son parent Services.
        /// </summary>
        /// <param name="reference">Elément DataObjectDirectory de référence pour un ajout à la position référénce.</param>
        /// <param name="positionReference">Position de l'ajout par rapport à l'élément de référence (avant, après).</param>
        /// <returns>L'élément DataObjectDirectory dupliqué.</returns>
        public DataObjectDirectory Duplicate(SclElement sclElement = null, DataObjectDirectory reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            DataObjectDirectory copy = null;
            // sclElement selects the parent under which the copy is created and listed.
            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var dataObjectDirectorys = parent.GetList(SclDef.SCL_E_DataObjectDirectory);
                if (dataObjectDirectorys != null)
                {
                    // Deep copy of the node.
                    var xel = new XElement(this.GetXElement());
                    if (xel != null)
                    {
                        // Null when the parent or its DataObjectDirectory list is missing.
                        copy = DataObjectDirectory.CreateAndAddToList(parent, xel, dataObjectDirectorys, true, reference, positionReference);
                    }
                }
            }
            return copy;
        }

        /// <summary>
        /// Constructeur d'un nouvel élément.
        /// </summary>
        public DataObjectDirectory(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, DataObjectDirectory reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // Must come after base construction, which sets the parent.
            if (parent != null) GetParent().AddChild(this);
            this.OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Créer un nouvel élément DataObjectDirectory et l'ajouter à la liste.
        /// </summary>
        /// <returns>Le nouvel élément DataObjectDirectory créé.</returns>
        public static DataObjectDirectory CreateAndAddToList(SclElement parent, XElement node, List<SclElement> dataObjectDirectorys = null, bool createXElement = false, DataObjectDirectory reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            DataObjectDirectory addedElement = null;
            // Requires a manager, taken from the parent or from elementMng; otherwise null is
            // returned.
            SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                // The empty definition list means no attributes are declared for this element.
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // création de l'élément typé
                    addedElement = new DataObjectDirectory(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped: referenceNoTyped);
                    // ajout en liste
                    if (addedElement != null && dataObjectDirectorys != null)
                    {
                        if (reference != null) // un élément de référence a été défini
                        {
                            // A reference not in the list leaves the created element unlisted.
                            int index = dataObjectDirectorys.IndexOf(reference);
                            if (index != -1)
                            {
                                // After inserts past the reference; Before inserts in its place
                                // and shifts it forward.
                                if (positionReference == SclPosition.After) index++;
                                dataObjectDirectorys.Insert(index, addedElement);
                            }
                        }
                        else if (positionReference == SclPosition.After)
                        {
                            dataObjectDirectorys.Add(addedElement); // ajouter à la fin de la liste
                        }
                        else if (positionReference == SclPosition.Before)
                        {
                            dataObjectDirectorys.Insert(0, addedElement); // ajouter au début de la liste
                        }
                    }
                }
            }
            return addedElement;
        }
        /// <summary>
        /// Déclarer le noeud DataObjectDirectory dans SclElement et charger en mémoire (non supprimé si remove).
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> elements = null;
            if (parentElement != null)
            {
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DataObjectDirectory);
                elements = new List<SclElement>();
                // The flags match ConfReportControl and ConfSG, which pass false, true.
                parentItem.DeclareElement(SclDef.SCL_E_DataObjectDirectory, elements, false, true);
                foreach (var itemElement in nodes)
                {
                    // Nodes are appended in file order.
                    DataObjectDirectory.CreateAndAddToList(parentItem, itemElement, elements);
                }
            }
            return elements;
        }
    }
}

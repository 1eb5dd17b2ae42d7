using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Classe Services/ConfReportControl du SCL.
    /// </summary>
    public class ConfReportControl : SclElement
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
            // The change is routed through SclOperation.EChange with this element's change-set
            // values rather than written to the XElement directly, so the edit is recorded in
            // change tracking.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Attribut bufConf.
        /// </summary>
        public string SclAbufConf
        {
            // Reads go through the base attribute helper, so the result is whatever GetAttribute
            // returns for an absent bufConf.
            get { return GetAttribute(SclDef.SCL_A_bufConf); }
            // Writes go through SetAttribute so the XML file and change tracking stay in step.
            set { SetAttribute(SclDef.SCL_A_bufConf, value); }
        }
        /// <summary>
        /// Attribut bufMode.
        /// </summary>
        public string SclAbufMode
        {
            get { return GetAttribute(SclDef.SCL_A_bufMode); }
            set { SetAttribute(SclDef.SCL_A_bufMode, value); }
        }
        /// <summary>
        /// Attribut max.
        /// </summary>
        public string SclAmax
        {
            get { return GetAttribute(SclDef.SCL_A_max); }
            set { SetAttribute(SclDef.SCL_A_max, value); }
        }
        /// <summary>
        /// Attribut maxBuf.
        /// </summary>
        public string SclAmaxBuf
        {
            get { return GetAttribute(SclDef.SCL_A_maxBuf); }
            set { SetAttribute(SclDef.SCL_A_maxBuf, value); }
        }

        /// <summary>
        /// Récupérer l'élément parent Services de cet élément.
        /// </summary>
        /// <returns>Elément parent Services</returns>
        public Services GetServices() => GetParent() as Services;
        /// <summary>
        /// Dupliquer cet élément ConfReportControl dans son parent Services.
        /// </summary>
        /// <param name="reference">Elément ConfReportControl de référence pour un ajout à la position référénce.</param>
        /// <param name="positionReference">Position de l'ajout par rapport à l'élément de référence (avant, après).</param>
        /// <returns>L'élément ConfReportControl dupliqué.</returns>
        public ConfReportControl Duplicate(SclElement sclElement = null, ConfReportControl reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            ConfReportControl copy = null;
            // An explicit sclElement chooses which list receives the copy; the copy is created
            // under that same element.
            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var confReportControls = parent.GetList(SclDef.SCL_E_ConfReportControl);
                if (confReportControls != null)
                {
                    // The XElement copy constructor makes a deep copy, so the duplicate's
                    // attributes and children are detached from the source node.
                    var xel = new XElement(this.GetXElement());
                    if (xel != null)
                    {
                        // createXElement is true so the copied node gets inserted into the file,
                        // not just wrapped in memory.
                        copy = ConfReportControl.CreateAndAddToList(parent, xel, confReportControls, true, reference, positionReference);
                    }
                }
            }
            // Null when there is no parent or the parent has no declared ConfReportControl list.
            return copy;
        }

        /// <summary>
        /// Constructeur d'un nouvel élément.
        /// </summary>
        public ConfReportControl(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ConfReportControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // The base constructor stores the parent; GetParent() is used here after that, so
            // registering as a child has to stay after base construction.
            if (parent != null) GetParent().AddChild(this);
            this.OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Créer un nouvel élément ConfReportControl et l'ajouter à la liste.
        /// </summary>
        /// <returns>Le nouvel élément ConfReportControl créé.</returns>
        public static ConfReportControl CreateAndAddToList(SclElement parent, XElement node, List<SclElement> confReportControls = null, bool createXElement = false, ConfReportControl reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ConfReportControl addedElement = null;
            // Without a parent, the manager must come from elementMng; if both are missing,
            // nothing is created and null is returned.
            SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                // Always true because the list is created just above; the nested null checks only
                // stop creation if an attribute definition fails.
                if (sclAttributeDefinitions != null)
                {
                    // The four definitions, bufConf, bufMode, max and maxBuf, are added in this
                    // order and all must succeed before the element is built.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_bufConf, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_bufMode, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_max, true, null);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_maxBuf, true, null);
                                if (sclAttributeDefinition != null)
                                {
                                    sclAttributeDefinitions.Add(sclAttributeDefinition);
                                    // création de l'élément typé
                                    addedElement = new ConfReportControl(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped: referenceNoTyped);
                                    // ajout en liste
                                    if (addedElement != null && confReportControls != null)
                                    {
                                        if (reference != null) // un élément de référence a été défini
                                        {
                                            // The reference is matched by its position in this
                                            // list. If it is not in the list, the element is still
                                            // created but is left out of the list.
                                            int index = confReportControls.IndexOf(reference);
                                            if (index != -1)
                                            {
                                                // After means the slot past the reference. With the
                                                // reference at index 2, the new element goes to
                                                // index 3.
                                                if (positionReference == SclPosition.After) index++;
                                                confReportControls.Insert(index, addedElement);
                                            }
                                        }
                                        else if (positionReference == SclPosition.After)
                                        {
                                            confReportControls.Add(addedElement); // ajouter à la fin de la liste
                                        }
                                        else if (positionReference == SclPosition.Before)
                                        {
                                            confReportControls.Insert(0, addedElement); // ajouter au début de la liste
                                        }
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
        /// Déclarer le noeud ConfReportControl dans SclElement et charger en mémoire (non supprimé si remove).
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> elements = null;
            if (parentElement != null)
            {
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ConfReportControl);
                elements = new List<SclElement>();
                // The last two flags differ from DAType/DOType, which pass false, false. Keep them
                // as they are unless the meaning of DeclareElement's flags is checked.
                parentItem.DeclareElement(SclDef.SCL_E_ConfReportControl, elements, false, true);
                foreach (var itemElement in nodes)
                {
                    // Items are appended in file order, since no reference is given and the
                    // position defaults to After.
                    ConfReportControl.CreateAndAddToList(parentItem, itemElement, elements);
                }
            }
            return elements;
        }
    }
}

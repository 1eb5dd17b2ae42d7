/*
 * Builds ServerAt objects from the direct ServerAt children of an XML element and keeps them in an
 * ordered list registered on the parent item. LoadAndCreateList declares the list and passes each
 * node to CreateAndAddToList. That method defines the apName and desc attributes, constructs the
 * object and inserts it relative to an optional reference. It then loads the Text and Private
 * children from the same node.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class ServerAt
    {

        // Constructor

        public ServerAt(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition= null, bool createXElement= false, ServerAt reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // The base call has already taken reference, or referenceNoTyped when reference is
            // null, as its anchor; the parent registration runs before OnCreated.
            if (parent != null)
                GetParent().AddChild(this, 0);
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null when no manager is found or an attribute definition cannot be created.
        /// Example: with list [A, B, C] and reference A, After inserts at 0 + 1 = 1, giving [A,
        /// new, B, C], and Before inserts at 0, giving [new, A, B, C]. A reference not in the list
        /// leaves the object unlisted. Without a reference, After appends and Before inserts first;
        /// other positions leave the list as it was.
        /// </summary>
        public static ServerAt CreateAndAddToList(SclElement parent, XElement node, List<SclElement> serverAts= null, bool createXElement= false, ServerAt reference= null, SclPosition positionReference= SclPosition.After, SclElementMng elementMng= null, SclElement referenceNoTyped= null)
        {
            ServerAt ServerAt = null;
            // elementMng is used only when parent is null.
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_apName, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);

                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);

                            ServerAt = new ServerAt(sclMng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                            if (ServerAt != null)
                            {
                                if (serverAts != null)
                                {
                                    if (reference != null)
                                    {
                                        int index = serverAts.IndexOf(reference);
                                        if (index != -1)
                                        {
                                            if (positionReference == SclPosition.After)
                                                index++;
                                            serverAts.Insert(index, ServerAt);
                                        }
                                    }
                                    else if (positionReference== SclPosition.After)
                                        serverAts.Add(ServerAt);
                                    else if (positionReference== SclPosition.Before)
                                        serverAts.Insert(0, ServerAt);
                                }

                                // Children are read from the node that built this object, which in
                                // Duplicate is the cloned XML.
                                ServerAt.Texts= Text.LoadAndCreateList(node, ServerAt);
                                ServerAt.Privates= Private.LoadAndCreateList(node, ServerAt);
                            }
                        }
                    }
                }
            }

            return ServerAt;
        }

        /// <summary>
        /// Returns null only for a null parentElement; otherwise it returns the declared list,
        /// empty when no ServerAt children are found.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> serverAts = null;

            if (parentElement != null)
            {
                // Only direct children with this namespace and local name match.
                IEnumerable<XElement> xelements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ServerAt);
                serverAts = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_ServerAt, serverAts, false, true);

                foreach (XElement node in xelements)
                {
                    CreateAndAddToList(parentItem, node, serverAts);
                }
            }

            return serverAts;
        }

    }
}

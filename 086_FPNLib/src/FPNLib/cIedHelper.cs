/*
 * Reads and edits an SCL XML document. An instance keeps the document, its first IED and its
 * DataTypeTemplates element, and resolves slash-separated paths of the form
 * "ldInst/prefix:lnClass:inst/name/..." in two steps: first through the LDevice to an LN, then
 * down either the instance tree or the template type chain. Query methods list LNs, LDevices,
 * control blocks, data sets and type names from those cached elements. Static helpers copy, merge
 * or remove Private elements between elements that may belong to different documents, keyed on
 * their type attributes and comma-separated texts. RemoveUnusedDataTypes prunes unreferenced
 * templates in four ordered passes, each counting only what the previous pass kept.
 */
using System;
using FPNLib.Extensions;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Xml;
using System.Text.RegularExpressions;

namespace FPNLib
{
    /// <summary>
    /// Each instance is bound to the XDocument given to its constructor and to the first IED and
    /// first DataTypeTemplates found in it. The static members take elements or documents directly,
    /// and CheckIfTemplatesMatch reads the template elements of two instances at once.
    /// </summary>
    internal class cIedHelper
    {
        #region Variables

        /// <summary>
        /// Represents the SCL file
        /// </summary>
        private XDocument XMLObj;

        /// <summary>
        /// Represents an IED element from SCD/CID... file
        /// </summary>
        private XElement iedElem;

        /// <summary>
        /// IED name
        /// </summary>
        private string iedName;

        /// <summary>
        /// First DataTypeTemplates element of the document, with its comment nodes stripped by the
        /// constructor, or null when the document has none. The template lookups dereference it, so
        /// they need a document that has one.
        /// </summary>
        private XElement dataTypeTemplatesElem;

        #endregion Variables

        #region Constructeurs

        /// <summary>
        /// Initializes a new instance of the <see cref="cIedHelper"/> class.
        /// </summary>
        private cIedHelper()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="cIedHelper" /> class.
        /// </summary>
        /// <param name="xmlObj">The XML object.</param>
        public cIedHelper(XDocument xmlObj)
        {
            // Keeps the caller's document by reference, so edits made through this helper,
            // including the comment removal below, are seen by every other holder of the same
            // XDocument.
            this.XMLObj = xmlObj;
            // Only the first IED in document order is used. Both the element and its name
            // attribute must exist, because the next line dereferences them.
            this.iedElem = XMLObj.Descendants(XMLObj.Root.Name.Namespace + "IED").FirstOrDefault();
            this.iedName = this.iedElem.Attribute("name").Value;
            // Null here when the document has no DataTypeTemplates; the guard below then skips the
            // comment removal.
            this.dataTypeTemplatesElem = this.XMLObj.Descendants(this.XMLObj.Root.Name.Namespace + "DataTypeTemplates").FirstOrDefault();
            if (dataTypeTemplatesElem != null)
            {
                // Removes comment nodes at every depth below the templates, editing the shared
                // document in place; elements and attributes are left unchanged.
                dataTypeTemplatesElem.DescendantNodes().Where(x => x.NodeType == XmlNodeType.Comment).Remove();
            }
        }

        #endregion Constructeurs

        #region Methods

        /// <summary>
        /// Gets the XML document.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns></returns>
        public XDocument GetXmlDocument(string path)
        {
            // Makes the loaded file the document that the path lookups and the XMLObj-based
            // queries search. The IED and template fields are not reassigned here.
            this.XMLObj = XDocument.Load(path);
            return this.XMLObj;
        }

        /// <summary>
        /// Gets the ied element.
        /// </summary>
        /// <returns></returns>
        public XElement GetIedElement()
        {
            return this.iedElem;
        }

        /// <summary>
        /// Gets the data type templates.
        /// </summary>
        /// <returns></returns>
        public XElement GetDataTypeTemplates()
        {
            return this.dataTypeTemplatesElem;
        }

        /// <summary>
        /// Get the parent node of the given node with the given local name.
        /// Warning! Can be itself.
        /// </summary>
        /// <param name="elem">Current element</param>
        /// <param name="ancestorLocalName">Ancestor local name</param>
        /// <returns>Parent element or null if parent element do not exist</returns>
        public static XElement GetAncestor(XElement elem, string ancestorLocalName)
        {
            // Starts at elem itself, so an element whose local name already matches is returned
            // unchanged. Only local names are compared, so the namespace does not matter. Null
            // input, or reaching the root without a match, gives null. For example, an SDI under a
            // DOI under an LN gives that LN for "LN", but an element under LN0 gives null because
            // "LN0" is a different name.
            while (elem != null)
            {
                if (elem.Name.LocalName == ancestorLocalName)
                {
                    return elem;
                }
                elem = elem.Parent;
            }

            return null;
        }

        /// <summary>
        /// Gets the element from path.
        /// </summary>
        /// <param name="elemPath">The elem path.</param>
        /// <returns></returns>
        public XElement GetElementFromPath(string elemPath)
        {
            // Resolves the first two segments through GetLNFromPath, then each further segment
            // picks the first direct child whose name attribute equals it. For
            // "LD0/:XCBR:1/Pos/stVal" the LN is found, then its child named "Pos", then that
            // child's child named "stVal". With only two segments the LN itself is returned. A
            // segment with no match makes the result null. If GetLNFromPath falls back to the
            // LDevice, the walk starts from the LDevice.
            XElement ln = GetLNFromPath(elemPath);
            //On découpe le chemin en un tableau
            string[] splitPath = elemPath.Split("/".ToCharArray());
            //On recherche le premier noeud
            if (ln != null && splitPath.Length > 2)
            {
                for (int i = 2; i < splitPath.Length && ln != null; i++)
                {
                    ln = ln.Elements().Where(x => x.Attribute("name") != null && x.Attribute("name").Value == splitPath[i]).FirstOrDefault();
                }
            }
            return ln;
        }

        /// <summary>
        /// Gets the LN from path.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns></returns>
        public XElement GetLNFromPath(string path)
        {
            string prefix;
            string lnClass;
            string inst;
            string ln = "";
            //on découpe le chemin en un tableau
            string[] valueTable = path.Split("/".ToCharArray());
            // The path must contain at least one slash, because index 1 is read unconditionally;
            // any segments after the second are ignored here.
            string LD = valueTable[0];
            ln = valueTable[1];
            //On recherche le ldevice dont le nom/instance est LD
            var found = XMLObj.Descendants(XMLObj.Root.Name.Namespace + "LDevice").Where(x => x.Attribute("inst").Value == LD).FirstOrDefault();
            if (found == null)
            {
                return found;
            }
            //Si c'est valide on effectue le test pour savoir si on recherche un Ln (a:b:c), (lnclass),(inst) ou (prefix)
            if (found.Descendants().Count() > 0)
            {
                if (ln.ToString() != "")
                {
                    // The LN part must contain two colons, because all three parts are read by
                    // index. An LN0 is normally written with an empty prefix and inst, as in
                    // ":LLN0:".
                    string[] test = ln.Split(":".ToCharArray());
                    prefix = test[0].ToString();
                    lnClass = test[1].ToString();
                    inst = test[2].ToString();
                    // The pattern of empty and non-empty parts decides which attributes must match
                    // among the LDevice's direct children. An empty part is not compared, except
                    // in this first branch, where an empty prefix requires the LN's prefix to be
                    // missing or empty. Example: ":XCBR:1" takes this branch and finds the child
                    // with no prefix, lnClass XCBR and inst 1.
                    if (prefix == "" && lnClass != "" && inst != "")
                    {
                        return found.Elements().Where(x => string.IsNullOrEmpty((string) x.Attribute("prefix")) && (string) x.Attribute("lnClass") == lnClass && (string) x.Attribute("inst") == inst).FirstOrDefault();
                    }
                    else
                    {
                        // Empty lnClass: the match uses prefix and inst only, so the first LN with
                        // that prefix and inst wins, whatever its class.
                        if (lnClass == "" && prefix != "" && inst != "")
                        {
                            return found.Elements().Where(x => (string)x.Attribute("prefix") == prefix && (string)x.Attribute("inst") == inst).FirstOrDefault();
                        }
                        else
                        {
                            // Empty inst with prefix and lnClass given: inst is not compared, so
                            // the first such LN of any instance is returned.
                            if (inst == "" && prefix != "" && lnClass != "")
                            {
                                return found.Elements().Where(x => (string)x.Attribute("prefix") == prefix && (string)x.Attribute("lnClass") == lnClass).FirstOrDefault();
                            }
                            else
                            {
                                // Only lnClass given, as in ":LLN0:": prefix and inst are ignored
                                // and the first direct child with that lnClass is returned.
                                if (inst == "" && prefix == "" && lnClass != "")
                                {
                                    return found.Elements().Where(x => (string)x.Attribute("lnClass") == lnClass).FirstOrDefault();
                                }
                                else
                                {
                                    // All three parts given: prefix, lnClass and inst must all
                                    // match exactly.
                                    if (inst != "" && prefix != "" && lnClass != "")
                                    {
                                        return found.Elements().Where(x => (string)x.Attribute("prefix") == prefix && (string)x.Attribute("lnClass") == lnClass && (string)x.Attribute("inst") == inst).FirstOrDefault();
                                    }
                                }
                            }
                        }
                    }
                }
                // Reached when the LN part is empty or its pattern fits no branch, for example
                // "::1" or "::". In these cases the LDevice itself is returned. A branch that
                // matched its pattern but found nothing has already returned null.
                return found;
            }
            return null;
        }

        /// <summary>
        /// Gets the doi from path.
        /// </summary>
        /// <param name="lnPath">The ln path.</param>
        /// <returns></returns>
        public XElement GetDOIFromPath(string lnPath)
        {
            // Takes the same path form as GetLNFromPath plus a third segment naming the DOI. The
            // DOI is looked up among all descendants of the matching LN elements, and the first
            // one with that name in document order is returned.
            string prefix;
            string lnClass;
            string inst;
            string DOI;
            string ln = "";
            //on découpe le chemin en un tableau
            string[] valueTable = lnPath.Split("/".ToCharArray());
            //si la taille du tableau est supérieure à 2
            if (valueTable.Length > 2)
            {
                // A path with fewer than three segments skips this block and returns null.
                string LD = valueTable[0];
                ln = valueTable[1];
                DOI = valueTable[2];
                //On recherche le ldevice dont le nom/instance est LD
                var found = XMLObj.Descendants(XMLObj.Root.Name.Namespace + "LDevice").Where(x => (string)x.Attribute("inst") == LD);
                // The count is zero when no LDevice matches or the matches are empty, and that
                // case falls through to null.
                if (found.Descendants().Count() > 0)
                {
                    if (ln.ToString() != "")
                    {
                        // As in GetLNFromPath, the LN part must contain two colons.
                        string[] test = ln.Split(":".ToCharArray());
                        prefix = test[0].ToString();
                        lnClass = test[1].ToString();
                        inst = test[2].ToString();
                        if (prefix == "" && lnClass != "" && inst != "")
                        {
                            // An empty prefix matches only LNs whose prefix attribute is missing
                            // or empty, as in the LN lookup.
                            return found.Elements().Where(x => string.IsNullOrEmpty((string)x.Attribute("prefix")) && (string)x.Attribute("lnClass") == lnClass && (string)x.Attribute("inst") == inst).Descendants(XMLObj.Root.Name.Namespace + "DOI").Where(x => (string)x.Attribute("name") == DOI).FirstOrDefault();
                        }
                        else
                        {
                            // These branches follow the same empty/non-empty pattern table as
                            // GetLNFromPath. Each returns the first DOI of that name under any
                            // matching LN, or null; none of them returns the LDevice.
                            if (lnClass == "" && prefix != "" && inst != "")
                            {
                                return found.Elements().Where(x => (string)x.Attribute("prefix") == prefix && (string)x.Attribute("inst") == inst).Descendants(XMLObj.Root.Name.Namespace + "DOI").Where(x => (string)x.Attribute("name") == DOI).FirstOrDefault();
                            }
                            else
                            {
                                if (inst == "" && prefix != "" && lnClass != "")
                                {
                                    return found.Elements().Where(x => (string)x.Attribute("prefix") == prefix && (string)x.Attribute("lnClass") == lnClass).Descendants(XMLObj.Root.Name.Namespace + "DOI").Where(x => (string)x.Attribute("name") == DOI).FirstOrDefault();
                                }
                                else
                                {
                                    if (inst != "" && prefix != "" && lnClass == "")
                                    {
                                        return found.Elements().Where(x => (string)x.Attribute("prefix") == prefix && (string)x.Attribute("inst") == inst).Descendants(XMLObj.Root.Name.Namespace + "DOI").Where(x => (string)x.Attribute("name") == DOI).FirstOrDefault();
                                    }
                                    else
                                    {
                                        if (inst != "" && prefix == "" && lnClass != "")
                                        {
                                            return found.Elements().Where(x => (string)x.Attribute("inst") == inst && (string)x.Attribute("lnClass") == lnClass).Descendants(XMLObj.Root.Name.Namespace + "DOI").Where(x => (string)x.Attribute("name") == DOI).FirstOrDefault();
                                        }
                                        else
                                        {
                                            if (inst == "" && prefix != "" && lnClass != "")
                                            {
                                                return found.Elements().Where(x => (string)x.Attribute("prefix") == prefix && (string)x.Attribute("lnClass") == lnClass).Descendants(XMLObj.Root.Name.Namespace + "DOI").Where(x => (string)x.Attribute("name") == DOI).FirstOrDefault();
                                            }
                                            else
                                            {
                                                if (inst == "" && prefix == "" && lnClass != "")
                                                {
                                                    return found.Elements().Where(x => (string)x.Attribute("lnClass") == lnClass).Descendants(XMLObj.Root.Name.Namespace + "DOI").Where(x => (string)x.Attribute("name") == DOI).FirstOrDefault();
                                                }
                                                else
                                                {
                                                    if (inst != "" && prefix != "" && lnClass != "")
                                                    {
                                                        return found.Elements().Where(x => (string)x.Attribute("prefix") == prefix && (string)x.Attribute("lnClass") == lnClass && (string)x.Attribute("inst") == inst).Descendants(XMLObj.Root.Name.Namespace + "DOI").Where(x => (string)x.Attribute("name") == DOI).FirstOrDefault();
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    // When the LN part is empty or no branch applies, the first matching LDevice
                    // is returned instead of a DOI.
                    return found.FirstOrDefault();
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the do element from path.
        /// </summary>
        /// <param name="doPath">The DO path.</param>
        /// <returns></returns>
        public XElement GetDOElementFromPath(string doPath)
        {
            // Expects at least three segments, "LD/ln/DO". Further segments are ignored, which
            // lets GetDAElementFromPath pass a full DA path to this method.
            string[] splitPath = doPath.Split(new char[] { '/' });

            // The LN lookup uses only the first two segments.
            XElement ln = GetLNFromPath(splitPath[0] + "/" + splitPath[1]);

            if (ln == null)
            {
                return null;
            }

            // The LN must have an lnType attribute; its value is the id of the template searched
            // below.
            string lnType = ln.Attributes().FirstOrDefault(att => att.Name == "lnType").Value;
            // The template is the first descendant of any kind whose id equals lnType, and it must
            // exist. The result is that template's first descendant in document order whose name
            // equals the third segment. It is therefore a template entry, not an instance DOI, or
            // null when no entry has that name.
            return dataTypeTemplatesElem.Descendants().FirstOrDefault(lnNode => lnNode.Attributes().Any(att => att.Name == "id" && att.Value == lnType))
                .Descendants().FirstOrDefault(doNode => doNode.Attributes().Any(att => att.Name == "name" && att.Value == splitPath[2]));
        }

        /// <summary>
        /// Gets the da element from path.
        /// </summary>
        /// <param name="daPath">The da path.</param>
        /// <returns></returns>
        public XElement GetDAElementFromPath(string daPath)
        {
            // Starts from the template DO entry for the first three segments, then follows the
            // type chain one remaining segment at a time. Example
            // "LD0/:MMXU:1/PhV/phsA/cVal/mag/f": PhV gives its type; phsA, cVal and mag are each
            // found by name in the current type and their type is followed. Then f, which has no
            // type attribute, ends the walk and is returned.
            XElement daElem = GetDOElementFromPath(daPath);
            if (daElem != null)
            {
                // Every direct child of the templates must have an id attribute, and the DO entry
                // must have a type attribute, because both are read without a check.
                XElement daType = (from x in this.dataTypeTemplatesElem.Elements()
                                   where x.Attribute("id").Value.ToString() == daElem.Attribute("type").Value.ToString()
                                   select x).FirstOrDefault();
                List<string> splitPath = daPath.Split(new char[] { '/' }).ToList();
                // Finds where the DO name sits in the path and removes it and everything before
                // it. In the example above this leaves phsA, cVal, mag and f.
                int DONodetype = splitPath.IndexOf(daElem.Attribute("name").Value.ToString());
                splitPath.RemoveRange(0, DONodetype + 1);

                // With no names left, as for a bare DO path, the DO entry itself is returned.
                for (int i = 0; i < splitPath.Count; i++)
                {
                    daElem = (from x in daType.Elements()
                              where x.Attribute("name") != null && x.Attribute("name").Value.ToString() == splitPath[i]
                              select x).FirstOrDefault();
                    // A name with no match makes the result null. An entry without a type
                    // attribute counts as a leaf and is returned as it is, even if more names
                    // follow it.
                    if (daElem == null || daElem.Attribute("type") == null)
                    {
                        break;
                    }
                    else
                    {
                        // Moves down to the templates' direct child whose id equals the current
                        // entry's type.
                        daType = (from x in this.dataTypeTemplatesElem.Elements()
                                  where x.Attribute("id").Value.ToString() == daElem.Attribute("type").Value.ToString()
                                  select x).FirstOrDefault();
                    }
                }
            }
            return daElem;
        }

        /// <summary>
        /// Gets the name space.
        /// </summary>
        /// <param name="XDocmnt">The x docmnt.</param>
        /// <returns></returns>
        public static XNamespace GetNameSpace(XDocument XDocmnt)
        {
            // Falls back to the empty namespace for a null document or one without a root, so
            // names built with the result are unqualified.
            if (XDocmnt != null && XDocmnt.Root != null)
            {
                return XDocmnt.Root.Name.Namespace;
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Gets the name space.
        /// </summary>
        /// <returns></returns>
        public XNamespace GetNameSpace()
        {
            // Needs a document with a root. It reads XMLObj, so it reflects any document loaded by
            // GetXmlDocument.
            return this.XMLObj.Root.Name.Namespace;
        }

        /// <summary>
        /// Gets the prefixed path.
        /// </summary>
        /// <param name="xPath">The x path.</param>
        /// <param name="prefix">The prefix.</param>
        /// <returns></returns>
        public static string GetPrefixedPath(string xPath, string prefix)
        {
            // Adds prefix to each step of a slash-separated XPath that does not already have one.
            // Empty steps, which come from "//" or a leading slash, and steps starting with "@"
            // are left as they are. Because the string is split on "/", no step can start with
            // "/", so only "@" actually excludes a step here.
            char[] validLeadCharacters = "@/".ToCharArray();
            char[] quoteChars = "'\"".ToCharArray();

            List<string> elementList = xPath.Split("/".ToCharArray()).ToList();

            return string.Join("/", elementList.Select(x =>
            {
                if (!string.IsNullOrEmpty(x) && x.IndexOfAny(validLeadCharacters) != 0)
                {
                    // A step is prefixed when it has no colon after its first character, or when a
                    // quote appears before its first colon, so a colon inside a quoted predicate
                    // value does not count as a prefix. Example with prefix "p": in
                    // "IED[@name='a:b']" the quote is at index 10 and the colon at 12, giving
                    // "p:IED[@name='a:b']". "q:Header" stays unchanged and "SCL" becomes "p:SCL".
                    if (x.IndexOf(':') <= 0 || (x.IndexOfAny(quoteChars) >= 0 && x.IndexOfAny(quoteChars) <= x.IndexOf(':')))
                    {
                        return prefix + ":" + x;
                    }
                }
                return x;
            }).ToArray());
        }

        /// <summary>
        /// Gets all private elements.
        /// </summary>
        /// <param name="elem">The elem.</param>
        /// <returns></returns>
        public static List<XElement> GetAllPrivateElements(XElement elem)
        {
            // Returns a new list of the direct Private children in elem's own namespace, so
            // callers can remove or replace those elements while looping over the list. Private
            // elements nested deeper are not included.
            List<XElement> privateElementsList = new List<XElement>();
            foreach (XElement privateElem in elem.Elements(elem.Name.Namespace + "Private"))
            {
                if (privateElem.Name.LocalName == "Private")
                {
                    privateElementsList.Add(privateElem);
                }
            }
            return privateElementsList;
        }

        /// <summary>
        /// Copies all private types.
        /// </summary>
        /// <param name="srcElem">The source elem.</param>
        /// <param name="outLNElem">The out ln elem.</param>
        /// <param name="virtElem">The virt elem.</param>
        public static void CopyAllPrivateTypes(XElement srcElem, XElement outLNElem, XElement virtElem = null)
        {
            // Copies each source Private into outLNElem. A Private of the same type already in the
            // output is replaced; any other is inserted near the front, in source order. When
            // virtElem is given, a source Private whose type also occurs there may first take its
            // content from the virtual element. Every Private in the source and in the virtual
            // element must carry a type attribute, since its value is read without a check.
            List<XElement> privateList = GetAllPrivateElements(srcElem);
            List<XElement> virtualPrivate = null;
            if (virtElem != null)
            {
                virtualPrivate = GetAllPrivateElements(virtElem);
            }
            if (privateList != null && privateList.Count() > 0)
            {
                // Snapshot of the output's Privates, taken once before the loop, so a clone
                // inserted during this call is never matched by a later source Private of the same
                // type.
                List<XElement> copiedList = GetAllPrivateElements(outLNElem);
                XElement lastPrivateImplemented = null;
                foreach (XElement elem in privateList)
                {
                    // Deep copy, so the source document keeps its own element; the clone is what
                    // goes into the output.
                    XElement elemClone = new XElement(elem);
                    // Check if element was in source file
                    if (virtElem != null && virtualPrivate != null && virtualPrivate.Count > 0)
                    {
                        // Only the first virtual Private of the same type is used.
                        IEnumerable<XElement> virtualElems = virtualPrivate.Where(x => x.Attribute("type").Value == elem.Attribute("type").Value);
                        if (virtualElems.Any())
                        {
                            // Element exists in both files need to be updated in the virtual file
                            XElement virtualElemClone = virtualElems.First();
                            // For the listed scalar types only the text is taken from the virtual
                            // element; the clone keeps the source element's name and attributes.
                            if (IsSimpleValueToCopy(virtualElemClone))
                            {
                                elemClone.SetValue(virtualElemClone.Value);
                            }
                            else
                            {
                                string type = virtualElemClone.Attribute("type").Value;
                                switch (type)
                                {
                                    case "FennoZa-VlanDetails":
                                    case "FennoZa-PortAssignmentDetails":
                                        // For the two detail types in this switch, the whole
                                        // virtual element replaces the clone only when both the
                                        // VLAN layout and the port assignments of the virtual and
                                        // source sides agree; otherwise the source copy is used
                                        // unchanged. Other non-scalar types also keep the source
                                        // copy.
                                        if (IsVLANsEqual(virtualElemClone, elem) && IsPortAssignmentsEqual(virtualElemClone, elem))
                                        {
                                            elemClone = new XElement(virtualElemClone);
                                        }
                                        break;
                                }
                            }
                        }
                    }

                    XElement copiedElem = copiedList.Where(x => x.Attribute("type") != null && x.Attribute("type").Value.Equals(elem.Attribute("type").Value)).FirstOrDefault();
                    if (copiedElem != null)
                    {
                        // Replacing keeps the existing output Private's position.
                        copiedElem.ReplaceWith(elemClone);
                    }
                    else
                    {
                        // "Interface1-Publish-Enable" is forced to "1" only when it is newly
                        // added, not when it replaces an existing element. It also requires
                        // IsGSEConfigured to find, under outLNElem, an address value that differs
                        // from the literals that method compares against.
                        if (elemClone.Attribute("type").Value == "Interface1-Publish-Enable" && IsGSEConfigured(outLNElem))
                        {
                            elemClone.SetValue("1");
                        }

                        // The first inserted clone goes to the very start of outLNElem, and each
                        // later one goes right after the previously handled clone. New Privates
                        // therefore stay grouped in source order ahead of other content. A
                        // replaced element also becomes the anchor, so a new Private that follows
                        // it in the source is placed right after it.
                        if (lastPrivateImplemented == null)
                        {
                            outLNElem.AddFirst(elemClone);
                        }
                        else
                        {
                            lastPrivateImplemented.AddAfterSelf(elemClone);
                        }
                    }
                    lastPrivateImplemented = elemClone;
                }
            }
        }

        /// <summary>
        /// Determines whether [is gse configured] [the specified gse element].
        /// </summary>
        /// <param name="gseElement">The gse element.</param>
        /// <returns></returns>
        private static bool IsGSEConfigured(XElement gseElement)
        {
            // Looks only at the first Address element anywhere below the given element; no Address
            // gives false. Every descendant of that Address must have a type attribute, as it is
            // read without a check. The result is true when an APPID or MAC-Address value exists
            // and differs from the literal it is compared with.
            bool res = false;

            XElement addressElem = gseElement.Descendants().Where(x => x.Name.LocalName == "Address").FirstOrDefault();
            if (addressElem != null)
            {
                XElement appIdElement = addressElem.Descendants().Where(x => x.Attribute("type").Value == "APPID").FirstOrDefault();
                XElement mactAddElement = addressElem.Descendants().Where(x => x.Attribute("type").Value == "MAC-Address").FirstOrDefault();
                if ((appIdElement != null && appIdElement.Value != "0000") ||
                    (mactAddElement != null && mactAddElement.Value != "01-0C-CD-01-00-00"))
                {
                    res = true;
                }
            }

            return res;
        }

        /// <summary>
        /// Determines whether [is port assignments equal] [the specified virtual].
        /// </summary>
        /// <param name="virt">The virtual.</param>
        /// <param name="phys">The phys.</param>
        /// <returns></returns>
        private static bool IsPortAssignmentsEqual(XElement virt, XElement phys)
        {
            // Compares the port-detail and port-assignment-presentation Privates that sit beside
            // virt and phys under their parents, not virt and phys themselves. Any exception, such
            // as a missing attribute or parent, makes the result false.
            try
            {
                IEnumerable<XElement> virtualPortDetails = virt.Parent.Elements(virt.Name.Namespace + "Private").Where(x => x.Attribute("type").Value.Equals("FennoZa-PortDetails"));
                IEnumerable<XElement> physicalPortDetails = phys.Parent.Elements(virt.Name.Namespace + "Private").Where(x => x.Attribute("type").Value.Equals("FennoZa-PortDetails"));
                // When neither side has a port-detail Private, the result is "not equal". When
                // only one side has them, the count check below decides.
                if (!virtualPortDetails.Any() && !physicalPortDetails.Any())
                {
                    return false;
                }

                XNamespace xmlns = "http://www.zallanex-electric.com/FennoZa/XMLSchema";
                IEnumerable<XElement> portDetailsListVirt = virtualPortDetails.Elements(xmlns + "PortDetails");
                IEnumerable<XElement> portDetailsListPhys = physicalPortDetails.Elements(xmlns + "PortDetails");

                // Counts the PortDetails children across all port-detail Privates of each side.
                if (portDetailsListVirt.Count() != portDetailsListPhys.Count())
                {
                    return false;
                }

                foreach (XElement portVirt in portDetailsListVirt)
                {
                    // Each virtual PortDetails needs a physical one with the same tcp, udp and
                    // text. Only existence is checked, so virtual [A, A] against physical [A, B]
                    // passes this step: the counts agree and A is found each time.
                    if (!portDetailsListPhys.Where(x => x.Attribute("tcp").Value.Equals(portVirt.Attribute("tcp").Value) &&
                                                        x.Attribute("udp").Value.Equals(portVirt.Attribute("udp").Value) &&
                                                        x.Value.Equals(portVirt.Value)).Any())
                    {
                        return false;
                    }
                }

                IEnumerable<XElement> virtualPortAssignmentPresent = virt.Parent.Elements(virt.Name.Namespace + "Private").Where(x => x.Attribute("type").Value.Equals("FennoZa-PortAssignmentPresentations"));
                IEnumerable<XElement> physicalPortAssignmentPresent = phys.Parent.Elements(virt.Name.Namespace + "Private").Where(x => x.Attribute("type").Value.Equals("FennoZa-PortAssignmentPresentations"));

                // Presentations must be present on both sides or on neither. With neither, both
                // lists below are empty and the method returns true.
                if (virtualPortAssignmentPresent.Any() != physicalPortAssignmentPresent.Any())
                {
                    return false;
                }

                IEnumerable<XElement> portPresentVirtList = virtualPortAssignmentPresent.Elements(xmlns + "PortAssignmentPresentation");
                IEnumerable<XElement> portPresentPhysList = physicalPortAssignmentPresent.Elements(xmlns + "PortAssignmentPresentation");

                if (portPresentVirtList.Count() != portPresentPhysList.Count())
                {
                    return false;
                }

                foreach (XElement portPresentVirt in portPresentVirtList)
                {
                    // A virtual presentation is paired with the first physical one having the same
                    // commDetail, maxOccurs and minOccurs.
                    if (!portPresentPhysList.Where(x => x.Attribute("commDetail").Value.Equals(portPresentVirt.Attribute("commDetail").Value) &&
                                                        x.Attribute("maxOccurs").Value.Equals(portPresentVirt.Attribute("maxOccurs").Value) &&
                                                        x.Attribute("minOccurs").Value.Equals(portPresentVirt.Attribute("minOccurs").Value)).Any())
                    {
                        return false;
                    }

                    IEnumerable<XElement> portAssignVirt = portPresentVirt.Elements(xmlns + "Port");
                    // The Port list of the matching physical presentation is compared with the
                    // virtual one.
                    IEnumerable<XElement> portAssignPhys = portPresentPhysList.First(x => x.Attribute("commDetail").Value.Equals(portPresentVirt.Attribute("commDetail").Value) &&
                                                        x.Attribute("maxOccurs").Value.Equals(portPresentVirt.Attribute("maxOccurs").Value) &&
                                                        x.Attribute("minOccurs").Value.Equals(portPresentVirt.Attribute("minOccurs").Value)).Elements(xmlns + "Port");

                    // The Port lists of the paired presentations must have the same length, and
                    // every virtual Port text must appear among the physical ones.
                    if (portAssignVirt.Count() != portAssignPhys.Count())
                    {
                        return false;
                    }

                    foreach (XElement portAssing in portAssignVirt)
                    {
                        if (!portAssignPhys.Any(x => x.Value.Equals(portAssing.Value)))
                        {
                            return false;
                        }
                    }
                }
            }
            catch (Exception)
            {
                return false;
            }
            // Reached only when every comparison above has passed.
            return true;
        }

        /// <summary>
        /// Determines whether [is vlans equal] [the specified virtual].
        /// </summary>
        /// <param name="virt">The virtual.</param>
        /// <param name="phys">The phys.</param>
        /// <returns></returns>
        private static bool IsVLANsEqual(XElement virt, XElement phys)
        {
            // Each side must have exactly one SupportedVLANs child in the schema namespace held in
            // xmlns, and both sides must have the same total number of VLAN entries. Only how many
            // VLANs each interface attribute value has is compared; VLAN text and other attributes
            // are not read. Any exception, such as a VLAN without an interface attribute, gives
            // false.
            try
            {
                XNamespace xmlns = "http://www.zallanex-electric.com/FennoZa/XMLSchema";
                IEnumerable<XElement> supportedVLANsVirt = virt.Elements(xmlns + "SupportedVLANs");
                IEnumerable<XElement> supportedVLANsPhys = phys.Elements(xmlns + "SupportedVLANs");
                if (supportedVLANsVirt.Count() != supportedVLANsPhys.Count() || supportedVLANsVirt.Count() != 1)
                {
                    return false;
                }

                IEnumerable<XElement> vlansVirtList = supportedVLANsVirt.Elements(xmlns + "VLAN");
                IEnumerable<XElement> vlansPhysList = supportedVLANsPhys.Elements(xmlns + "VLAN");
                if (vlansVirtList.Count() != vlansPhysList.Count())
                {
                    return false;
                }

                // Groups the virtual VLANs by interface and requires the physical side to have the
                // same count for each group. Example: virtual interfaces [1, 1, 2] and physical
                // [1, 2, 2] have equal totals, but interface 1 has two virtual entries against one
                // physical, so the result is false.
                var virtualInterfaceCount = vlansVirtList.GroupBy(x => x.Attribute("interface").Value)
                                        .Select(x => new { InterfaceNo = x.Key, Count = x.Count() });

                int vlanSum = 0;
                foreach (var interfaceGroup in virtualInterfaceCount)
                {
                    int vlans = vlansPhysList.Where(x => x.Attribute("interface").Value == interfaceGroup.InterfaceNo).Count();
                    vlanSum += vlans;
                    if (interfaceGroup.Count != vlans)
                    {
                        return false;
                    }
                }

                if (vlanSum != vlansVirtList.Count())
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Determines whether [is simple value to copy] [the specified el].
        /// </summary>
        /// <param name="el">The el.</param>
        /// <returns></returns>
        private static bool IsSimpleValueToCopy(XElement el)
        {
            // Lists the Private types whose value is a single text that CopyAllPrivateTypes takes
            // over from the virtual element; any other type returns false. The element must have a
            // type attribute.
            switch (el.Attribute("type").Value)
            {
                case "2nd-IP": return true;
                case "2nd-IP-SUBNET": return true;
                case "2nd-IP-GATEWAY": return true;
                case "2nd-SUBNET-NAME": return true;
                case "2nd-OSI-PSEL": return true;
                case "2nd-OSI-SSEL": return true;
                case "2nd-OSI-TSEL": return true;
                case "TCP Keepalive": return true;
                default: return false;
            }
        }

        /// <summary>
        /// Copies the fennoza configurable attributes.
        /// </summary>
        /// <param name="srcElem">The source elem.</param>
        /// <param name="outElem">The out elem.</param>
        /// <param name="physParser">The phys parser.</param>
        /// <param name="outParser">The out parser.</param>
        public static void CopyFennozaConfigurableAttributes(XElement srcElem, XElement outElem, cIedHelper physParser, cIedHelper outParser)
        {
            // Merges the configurable-attributes list of the source's LN into the output's LN.
            // Only entries for srcElem are kept, and they are renamed to outElem where the
            // templates allow. Both elements must lie under an element named "LN"; GetAncestor
            // includes the element itself and does not accept "LN0". Otherwise nothing changes.
            XElement inLNElem = cIedHelper.GetAncestor(srcElem, "LN");
            XElement outLNElem = cIedHelper.GetAncestor(outElem, "LN");
            if (inLNElem != null && outLNElem != null)
            {
                // Only Privates of this type on the input LN drive the copy; when there are none,
                // the output is left unchanged.
                IEnumerable<XElement> inputConfigurableAttributes = cIedHelper.GetAllPrivateElements(inLNElem).Where(x => x.Attribute("type") != null && x.Attribute("type").Value.Equals("FennoZa-ConfigurableAttributes"));
                if (inputConfigurableAttributes != null && inputConfigurableAttributes.Count() > 0)
                {
                    // srcElem and outElem must carry name attributes, and for an SDI their parents
                    // must too.
                    string srcElemName = srcElem.Attribute("name").Value;
                    string outElemName = outElem.Attribute("name").Value;
                    bool isSDI = srcElem.Name.LocalName == "SDI";
                    bool isSameDOType = true;
                    // The texts of all matching Privates are joined without a separator and then
                    // split on commas, so each text is expected to end with a comma. Example:
                    // "Pos.ctlModel,Beh.stVal," splits into "Pos.ctlModel", "Beh.stVal" and an
                    // empty entry, which the next line removes.
                    List<string> configurableAttrToCopy = string.Join(string.Empty, inputConfigurableAttributes.Select(x => x.Value.ToString()).ToArray()).Split(new char[] { ',' }).ToList();
                    // Remove empty values
                    configurableAttrToCopy.RemoveAll(x => string.IsNullOrEmpty(x));
                    // Entries are dot paths starting at the DO name. For a DOI source the first
                    // segment is compared with its name; for an SDI, the second. With source DOI
                    // "Pos", the example above keeps only "Pos.ctlModel". For an SDI every entry
                    // needs at least two segments, since index 1 is read.
                    int elemIdx = isSDI ? 1 : 0;
                    configurableAttrToCopy = configurableAttrToCopy.Where(x => srcElemName.Equals(x.Split(new char[] { '.' })[elemIdx])).ToList();

                    if (isSDI)
                    {
                        string physicalDOName = srcElem.Parent.Attribute("name").Value;
                        string outDOName = outElem.Parent.Attribute("name").Value;
                        // For an SDI the first segment must also equal its parent DOI's name.
                        // isSameDOType compares the two parent names only.
                        configurableAttrToCopy.RemoveAll(x => physicalDOName != x.Split(new char[] { '.' })[0]);
                        isSameDOType = physicalDOName == outDOName;
                    }

                    // Entries are renamed only when the element name or the parent DOI name
                    // differs and CheckIfTemplatesMatch accepts the pair; otherwise they keep the
                    // source names.
                    if (!srcElemName.Equals(outElemName) || !isSameDOType)
                    {
                        // Check if name is changed or if DOType is different
                        if (CheckIfTemplatesMatch(srcElem, outElem, physParser, outParser))
                        {
                            for (int i = 0; i < configurableAttrToCopy.Count; i++)
                            {
                                string[] splitPath = configurableAttrToCopy[i].Split(new char[] { '.' });
                                // Example: source DOI "Ind1" and output "Ind5" turn "Ind1.stVal"
                                // into "Ind5.stVal". For an SDI with a different parent, the first
                                // segment is also set to the output parent's name.
                                splitPath[elemIdx] = outElemName;
                                if (isSDI && !isSameDOType)
                                {
                                    splitPath[0] = outElem.Parent.Attribute("name").Value;
                                }
                                configurableAttrToCopy[i] = string.Join(".", splitPath);
                            }
                        }
                    }

                    XElement newElem;
                    // When the output LN already has Privates of this type, their entries are kept
                    // and only entries not already present are appended.
                    IEnumerable<XElement> outputConfigurableAttributes = cIedHelper.GetAllPrivateElements(outLNElem).Where(x => x.Attribute("type") != null && x.Attribute("type").Value.Equals("FennoZa-ConfigurableAttributes"));
                    if (outputConfigurableAttributes != null && outputConfigurableAttributes.Count() > 0)
                    {
                        List<string> outConfAttr = string.Join(string.Empty, outputConfigurableAttributes.Select(x => x.Value.ToString()).ToArray()).Split(new char[] { ',' }).ToList();
                        outConfAttr.AddRange(configurableAttrToCopy.Where(x => !outConfAttr.Contains(x)));

                        // newElem is a new element, not one of the output Privates being removed.
                        // All of the output's Privates of this type are then replaced by this
                        // single merged one.
                        newElem = new XElement(outputConfigurableAttributes.ElementAt(0));
                        newElem.Value = string.Join(",", outConfAttr.ToArray()) + ",";
                        outputConfigurableAttributes.Remove();
                    }
                    else
                    {
                        // Without an existing output list, the first input Private is copied for
                        // its name and attributes and gets only the filtered entries; with no
                        // entries left, its text is a lone comma.
                        newElem = new XElement(inputConfigurableAttributes.ElementAt(0));
                        newElem.Value = string.Join(",", configurableAttrToCopy.ToArray()) + ",";
                    }

                    // The merged Private is placed at the very start of the output LN.
                    outLNElem.AddFirst(newElem);
                }
            }
        }

        /// <summary>
        /// Determines whether [is DA templates match] [the specified phys el].
        /// </summary>
        /// <param name="physicalElem">The phys el.</param>
        /// <param name="outElem">The out elem.</param>
        /// <returns></returns>
        private static bool CheckIfTemplatesMatch(XElement physicalElem, XElement outElem, cIedHelper physParser, cIedHelper outParser)
        {
            // Decides whether the output element's data type is covered by the physical one. Each
            // side's LN lnType leads to an LNodeType, and the DO entry named after the element (or
            // after its parent DOI, for an SDI) leads to a DOType. For an SDI, the SDO entry named
            // after it leads one level further. Each helper searches its own document. Both
            // elements must lie under an LN, and the DO and SDO entries must exist, because their
            // type attributes are read without checks.
            bool isMatching = false;

            XElement physicalLN = GetAncestor(physicalElem, "LN");
            XElement outLN = GetAncestor(outElem, "LN");
            bool isSDI = physicalElem.Name.LocalName == "SDI";

            XElement physicalLNType = physParser.dataTypeTemplatesElem.Elements(physParser.GetNameSpace() + "LNodeType")
                .Where(x => x.Attribute("id").Value == physicalLN.Attribute("lnType").Value).FirstOrDefault();

            XElement outLNType = outParser.dataTypeTemplatesElem.Elements(outParser.GetNameSpace() + "LNodeType")
                .Where(x => x.Attribute("id").Value == outLN.Attribute("lnType").Value).FirstOrDefault();

            if (physicalLNType != null && outLNType != null)
            {
                XElement physicalDO;
                XElement outDO;
                if (isSDI)
                {
                    physicalDO = physicalElem.Parent; // Case physicalElem is SDI get parent DO
                    outDO = outElem.Parent; // Case outElem is SDI get parent DO
                }
                else
                {
                    physicalDO = physicalElem;
                    outDO = outElem;
                }

                string physicalDOType = physicalLNType.Elements().Where(x => x.Attribute("name").Value == physicalDO.Attribute("name").Value).FirstOrDefault().Attribute("type").Value;
                string outDOType = outLNType.Elements().Where(x => x.Attribute("name").Value == outDO.Attribute("name").Value).FirstOrDefault().Attribute("type").Value;

                if (!string.IsNullOrEmpty(physicalDOType) && !string.IsNullOrEmpty(outDOType))
                {
                    XElement physicalDOTypeElem = physParser.dataTypeTemplatesElem.Elements(physParser.GetNameSpace() + "DOType")
                        .Where(x => x.Attribute("id").Value == physicalDOType).FirstOrDefault();
                    XElement outDOTypeElem = outParser.dataTypeTemplatesElem.Elements(outParser.GetNameSpace() + "DOType")
                        .Where(x => x.Attribute("id").Value == outDOType).FirstOrDefault();

                    // Case SDI is DO
                    if (physicalDOTypeElem != null && outDOTypeElem != null && isSDI)
                    {
                        string physicalSDOType = physicalDOTypeElem.Elements().Where(x => x.Attribute("name").Value == physicalElem.Attribute("name").Value).FirstOrDefault().Attribute("type").Value;
                        string outSDOType = outDOTypeElem.Elements().Where(x => x.Attribute("name").Value == outElem.Attribute("name").Value).FirstOrDefault().Attribute("type").Value;

                        physicalDOTypeElem = physParser.dataTypeTemplatesElem.Elements(physParser.GetNameSpace() + "DOType")
                            .Where(x => x.Attribute("id").Value == physicalSDOType).FirstOrDefault();
                        outDOTypeElem = outParser.dataTypeTemplatesElem.Elements(outParser.GetNameSpace() + "DOType")
                            .Where(x => x.Attribute("id").Value == outSDOType).FirstOrDefault();
                    }

                    // The types match when every child name of the output DOType appears among the
                    // physical DOType's children; a physical type with fewer children is rejected
                    // first. Example: physical {stVal, q, t, d} covers output {stVal, q, t}, but
                    // not {stVal, q, ctlModel}.
                    if (physicalDOTypeElem != null && outDOTypeElem != null && physicalDOTypeElem.Elements().Count() >= outDOTypeElem.Elements().Count())
                    {
                        foreach (XElement daElem in outDOTypeElem.Elements())
                        {
                            if (!physicalDOTypeElem.Elements().Any(x => x.Attribute("name").Value == daElem.Attribute("name").Value))
                            {
                                return false;
                            }
                        }

                        isMatching = true;
                    }
                }
            }

            return isMatching;
        }

        /// <summary>
        /// Copies all types of private.
        /// </summary>
        /// <param name="srcElem">The source elem.</param>
        /// <param name="outLNElem">The out ln elem.</param>
        /// <param name="virtElemPath">The virt elem path.</param>
        /// <param name="physElemPath">The phys elem path.</param>
        public static void CopyAllPrivateTypes_Meas(XElement srcElem, XElement outLNElem, string virtElemPath, string physElemPath)
        {
            // Clones every Private of srcElem and inserts them together at the start of outLNElem
            // in source order. They are not compared with Privates already there, so each call
            // adds a full set again.
            List<object> newPrivateList = new List<object>();
            List<XElement> privateList = GetAllPrivateElements(srcElem);
            if (privateList != null && privateList.Count() > 0)
            {
                List<XElement> copiedList = GetAllPrivateElements(outLNElem);
                foreach (XElement privateElem in privateList)
                {
                    XElement privateElemClone = new XElement(privateElem);
                    newPrivateList.Add(privateElemClone);
                }
                if (newPrivateList.Count > 0)
                {
                    outLNElem.AddFirst(newPrivateList);
                }
            }
        }

        /// <summary>
        /// Copies all types of private.
        /// </summary>
        /// <param name="srcElem">The source elem.</param>
        /// <param name="outLNElem">The out ln elem.</param>
        /// <param name="virtElemPath">The virt elem path.</param>
        /// <param name="physElemPath">The phys elem path.</param>
        public static void CopyAllPrivateTypes_doi(XElement srcElem, XElement outLNElem, string virtElemPath, string physElemPath)
        {
            // Acts only when some source Private text contains ".units.multiplier" or ".db";
            // otherwise it does nothing. In that case it pairs multiplier and db entries and
            // writes one Private whose text lists the pairs, with the physical element name
            // replaced by the virtual one.
            List<XElement> privateListCorrespondingToPhysicalPath = GetAllPrivateElements(srcElem);
            bool bFoundRequiredmultiplier = false;

            if (privateListCorrespondingToPhysicalPath != null)
            {
                foreach (XElement privateElem in privateListCorrespondingToPhysicalPath)
                {
                    if (privateElem.Value.Contains(".units.multiplier") || privateElem.Value.Contains(".db"))
                    {
                        bFoundRequiredmultiplier = true;
                        break;
                    }
                }
            }

            if (bFoundRequiredmultiplier)
            {
                List<object> newPrivateList = new List<object>();
                List<XElement> privateList = GetAllPrivateElements(srcElem);
                List<XElement> copiedList = GetAllPrivateElements(outLNElem);
                string allPrivateValueForElement = string.Empty;
                List<string> list = new List<string>();
                if (privateList.Count != 0)
                {
                    XElement privateElemClone = new XElement(privateList[0]);
                    privateElemClone.Value = string.Empty;

                    // to determine multiplier and db attribute correctly
                    foreach (XElement privateElem in privateList)
                    {
                        // Texts are joined without a separator and split on commas, as in the
                        // configurable-attributes merge.
                        allPrivateValueForElement += privateElem.Value;
                    }

                    string[] arrPrivateType = allPrivateValueForElement.Split(new char[] { ',' });

                    // to determine multiplier and db correctly
                    foreach (string attr1 in arrPrivateType)
                    {
                        if (!string.IsNullOrEmpty(attr1))
                        {
                            // Pairs are built only for multiplier entries that do not yet appear
                            // in any output Private text.
                            if (attr1.EndsWith("multiplier"))
                            {
                                if (copiedList.Where(elem => elem.Value.Contains(attr1)).Count() == 0)
                                {
                                    foreach (string attr2 in arrPrivateType)
                                    {
                                        if (!string.IsNullOrEmpty(attr2))
                                        {
                                            if (attr2.EndsWith("db") && attr1 != attr2)
                                            {
                                                // Example: for "AnIn1.units.multiplier" and
                                                // "AnIn1.db", ".db" is at index 5, the prefix taken
                                                // is "AnIn1.", and the pair
                                                // "AnIn1.units.multiplier,AnIn1.db," is recorded. A
                                                // db entry of another element, such as "AnIn2.db",
                                                // does not pair with it.
                                                int iIndex = attr2.IndexOf(".db");
                                                // The index comes from attr2 and is applied to
                                                // attr2, whose prefix attr1 must start with.
                                                if (attr1.StartsWith(attr2.Substring(0, iIndex + 1)))
                                                {
                                                    list.Add(attr1 + "," + attr2 + ",");
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // Only the last segment of each path is used: the physical one selects the
                    // pairs, and the virtual one replaces it in the result.
                    string[] arrPhysElem = physElemPath.Split(new char[] { '/' });
                    string[] arrVirtElem = virtElemPath.Split(new char[] { '/' });

                    // additonal_floats.3 from physical = additonal_floats.Y
                    if (privateList != null && privateList.Count() > 0)
                    {
                        foreach (string elem in list)
                        {
                            // A pair is skipped when its multiplier entry is already in the
                            // clone's text. It is used only when it starts with the physical
                            // element's last segment.
                            if (!privateElemClone.Value.Contains(elem.Substring(0, elem.IndexOf(","))))
                            {
                                if (elem.StartsWith(arrPhysElem[arrPhysElem.Length - 1]))
                                {
                                    privateElemClone.Value = privateElemClone.Value + elem;
                                    // to replace PRIVATE comment in SCL file which have additonal_floats.Y
                                    XElement privateElement = copiedList.Where(x => x.Attribute("type") != null && x.Attribute("type").Value.Equals(elem)).FirstOrDefault();
                                    // An output Private is replaced only when its type attribute
                                    // equals the whole pair string.
                                    if (privateElement != null)
                                    {
                                        privateElement.ReplaceWith(privateElemClone);
                                    }

                                    // Example: a physical path ending in "AnIn1" and a virtual
                                    // path ending in "AnIn7" turn
                                    // "AnIn1.units.multiplier,AnIn1.db," into
                                    // "AnIn7.units.multiplier,AnIn7.db,". The same clone object is
                                    // added once per used pair, and Replace rewrites every
                                    // occurrence in the accumulated text.
                                    privateElemClone.Value = privateElemClone.Value.Replace(arrPhysElem[arrPhysElem.Length - 1], arrVirtElem[arrVirtElem.Length - 1]);
                                    newPrivateList.Add(privateElemClone);
                                }
                            }
                        }
                    }

                    if (newPrivateList.Count > 0)
                    {
                        // Only the first list entry is passed to AddFirst. Every entry is the same
                        // clone, whose text by this point holds all the used pairs.
                        outLNElem.AddFirst(newPrivateList[0]);
                    }
                }
                else
                {
                    CopyAllPrivateTypes(srcElem, outLNElem);
                }
            }
        }

        /// <summary>
        /// Removes the private tags.
        /// </summary>
        /// <param name="nodePath">The node path.</param>
        /// <param name="nodeType">Type of the node.</param>
        /// <param name="outElem">The out elem.</param>
        public static void RemovePrivateTags(string nodePath, FPNDataTypes.FPNNodeType nodeType, XElement outElem)
        {
            // The list is a snapshot, so elements can be removed inside the loop. Only the last
            // segment of nodePath is matched; for example, a path ending in "Ind1" removes a
            // Private whose text is "Ind1.stVal,", because "." is not a word character.
            List<XElement> privateList = GetAllPrivateElements(outElem);
            if (privateList.Count != 0)
            {
                string[] arrPhysElem = nodePath.Split(new char[] { '/' });
                XElement privateElemClone = new XElement(privateList[0]);
                privateElemClone.Value = string.Empty;
                foreach (XElement elem in privateList)
                {
                    // Removes every output Private whose text contains the last path segment as a
                    // whole name, so "A1" does not match "A10".
                    if (Regex.IsMatch(elem.Value, @"(?<!\w)" + Regex.Escape(arrPhysElem[arrPhysElem.Length - 1]) + @"(?!\w)"))
                    {
                        elem.Remove();
                    }
                }
            }
        }

        /// <summary>
        /// Copies all the privates if IID.
        /// </summary>
        /// <param name="srcElem">The source elem.</param>
        /// <param name="outLNElem">The out ln elem.</param>
        public static void CopyAllPrivateTypesIID(XElement srcElem, XElement outLNElem)
        {
            // Adds clones of the source Privates whose type does not yet occur among the output's
            // Privates, all at the start of outLNElem in source order; existing output Privates
            // are never replaced. The output types are read once, so two source Privates of the
            // same new type are both added.
            List<object> newPrivateList = new List<object>();
            List<XElement> privateList = GetAllPrivateElements(srcElem);
            if (privateList != null && privateList.Count() > 0)
            {
                List<XElement> copiedList = GetAllPrivateElements(outLNElem);
                foreach (XElement privateElem in privateList)
                {
                    XElement privateElemClone = new XElement(privateElem);
                    if (copiedList.FirstOrDefault(x => x.Attribute("type") != null && x.Attribute("type").Value.Equals(privateElem.Attribute("type").Value)) == null)
                    {
                        newPrivateList.Add(privateElemClone);
                    }
                }
                if (newPrivateList.Count > 0)
                {
                    outLNElem.AddFirst(newPrivateList);
                }
            }
        }

        /// <summary>
        /// Copies the fennoza bindable types and fennoza user analog types from source element to output element.
        /// </summary>
        /// <param name="srcElem">The source elem.</param>
        /// <param name="outLNElem">The out ln elem.</param>
        public static void CopyGoosePrivateTypes(XElement srcElem, XElement outLNElem)
        {
            // Uses the same add-only rule as CopyAllPrivateTypesIID, restricted to the one type
            // named in the switch and to types starting with "VIP" or "OrdRun"; all other types
            // are skipped.
            List<object> newPrivateList = new List<object>();
            List<XElement> privateList = GetAllPrivateElements(srcElem);
            if (privateList != null && privateList.Count() > 0)
            {
                List<XElement> copiedList = GetAllPrivateElements(outLNElem);
                foreach (XElement privateElem in privateList)
                {
                    XElement privateElemClone = new XElement(privateElem);
                    if (copiedList.FirstOrDefault(x => x.Attribute("type") != null && x.Attribute("type").Value.Equals(privateElem.Attribute("type").Value)) == null)
                    {
                        string privateType = privateElemClone.Attribute("type").Value;
                        switch (privateType)
                        {
                            case "FennoZa-BindableType":
                                newPrivateList.Add(privateElemClone);
                                break;
                            default:
                                if (privateType.StartsWith("VIP") || privateType.StartsWith("OrdRun"))
                                {
                                    newPrivateList.Add(privateElemClone);
                                }
                                break;
                        }
                    }
                }
            }
            if (newPrivateList.Count > 0)
            {
                outLNElem.AddFirst(newPrivateList);
            }
        }

        #region Methods from LDevice

        /// <summary>
        /// Gets all LN classes.
        /// </summary>
        /// <returns> List of LN class</returns>
        public List<string> GetAllLNClasses()
        {
            // Collects lnClass from every LN0 and LN below the IED and removes duplicates; every
            // such element must have an lnClass attribute, since it is read without a check.
            List<string> LNClasses = new List<string>();
            foreach (XElement x in iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN0").Concat(iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN")))
            {
                LNClasses.Add(x.Attribute("lnClass").Value);
            }

            return LNClasses.Distinct().Select(i => i.ToString()).ToList();
        }

        /// <summary>
        /// Gets the LN types used for the LN class.
        /// </summary>
        /// <param name="lnClass">The LN class.</param>
        /// <returns></returns>
        public List<string> GetLnTypesUsedForLnClass(string lnClass)
        {
            // Returns the unique lnType values of those instances in first-seen order, visiting
            // LN0 instances before LN ones; each instance must have lnType.
            List<string> LNTypes = new List<string>();
            foreach (XElement x in GetLNInstances(lnClass))
            {
                string lnType = x.Attribute("lnType").Value;
                if (!LNTypes.Contains(lnType))
                {
                    LNTypes.Add(lnType);
                }
            }

            return LNTypes;
        }

        /// <summary>
        /// Gets the LN instances.
        /// </summary>
        /// <param name="lnClass">The LN class.</param>
        /// <returns>The list of LN instances which are present </returns>
        public IEnumerable<XElement> GetLNInstances(string lnClass)
        {
            // Deferred query: all LN0 elements come before all LN elements regardless of document
            // order, and an element without lnClass simply does not match.
            return iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN0").Concat(iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN")).Where(x => (string)x.Attribute("lnClass") == lnClass);
        }
        #endregion

        #region Methods from FPNLNode

        /// <summary>
        /// Gets all da.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="level">The level.</param>
        /// <returns></returns>
        public IEnumerable<XElement> GetAllDA(string type, string level)
        {
            // level is the local name of a kind of template element and type is its id. The direct
            // children of the first element of that kind with that id are returned. Every element
            // with that local name must have an id, and the requested id must exist.
            return XMLObj.Descendants(XMLObj.Root.Name.Namespace + "DataTypeTemplates").Descendants().Where(x => x.Name.LocalName == level).ToList()
               .Where(x => x.Attribute("id").Value.ToString() == type).FirstOrDefault().Elements().ToList();
        }

        #endregion

        #region Methods from RCB Controller

        public XElement GetDataTypeElementForNode(FPNDataTypes.cFPNMapNode node)
        {
            // Finds the element for the node's path according to its kind; any other node kind
            // leaves the result null.
            XElement resultNode = null;
            switch (node.NodeType)
            {
                case FPNDataTypes.FPNNodeType.LN:
                    resultNode = GetLNFromPath(node.ElementPath);
                    break;
                case FPNDataTypes.FPNNodeType.DO:
                case FPNDataTypes.FPNNodeType.SDO:
                    resultNode = GetDOElementFromPath(node.ElementPath);
                    break;
                case FPNDataTypes.FPNNodeType.DA:
                case FPNDataTypes.FPNNodeType.BDA:
                    resultNode = GetDAElementFromPath(node.ElementPath);
                    break;
            }

            // An element with a type attribute is swapped for the templates' direct child with
            // that id, or null if no child has it. An LN carries lnType rather than type, so for
            // an LN the instance element itself is returned, and a DA entry without type also
            // returns itself.
            if (resultNode != null && resultNode.Attribute("type") != null)
            {
                resultNode = (from x in this.dataTypeTemplatesElem.Elements()
                              where x.Attribute("id").Value.ToString() == resultNode.Attribute("type").Value.ToString()
                              select x).FirstOrDefault();
            }

            return resultNode;
        }

        /// <summary>
        /// Gets all logical devices.
        /// </summary>
        /// <param name="iedElement">The ied element.</param>
        /// <returns></returns>
        public static IEnumerable<XElement> GetAllLogicalDevices(XElement iedElement)
        {
            // Returns only LDevice elements that are direct children of a Server at any depth
            // below the IED; GetAllLDs returns every LDevice descendant instead.
            return iedElement.Descendants(iedElement.Name.Namespace + "Server").Elements(iedElement.Name.Namespace + "LDevice");
        }

        /// <summary>
        /// Gets all ls in ld.
        /// </summary>
        /// <param name="ldElem">The ld elem.</param>
        /// <returns></returns>
        public static IEnumerable<XElement> GetAllLNsInLD(XElement ldElem)
        {
            return ldElem.Descendants(ldElem.Name.Namespace + "LN0").Concat(ldElem.Descendants(ldElem.Name.Namespace + "LN"));
        }

        #endregion Methods from RCB Controller

        #region Query methods

        /// <summary>
        /// Gets the attribute of data type.
        /// </summary>
        /// <param name="nodeType">Type of the node.</param>
        /// <param name="nodeIdentifier">The node identifier.</param>
        /// <param name="nodeIdentifierValue">The node identifier value.</param>
        /// <param name="attributeName">Name of the attribute.</param>
        /// <returns></returns>
        public KeyValuePair<string, string> GetAttributeOfDataType(FPNDataTypes.FPNNodeType nodeType, string nodeIdentifier,
                                                                   string nodeIdentifierValue, string attributeName)
        {
            KeyValuePair<string, string> attributeKeyValuePair = new KeyValuePair<string, string>();
            // The element name comes from GetDescription on nodeType, in the root namespace. Every
            // such element must have the nodeIdentifier attribute, and more than one match throws
            // because of SingleOrDefault. When nothing matches or the attribute is missing, the
            // default pair with a null key and value is returned.
            var test = this.XMLObj.Descendants(XMLObj.Root.Name.Namespace + nodeType.GetDescription())
                .Where(x => x.Attribute(nodeIdentifier).Value == nodeIdentifierValue).SingleOrDefault();
            if (test != null && test.Attribute(attributeName) != null)
            {
                attributeKeyValuePair = new KeyValuePair<string, string>(attributeName, test.Attribute(attributeName).Value);
            }
            return attributeKeyValuePair;
        }

        /// <summary>
        /// Gets all do.
        /// </summary>
        /// <param name="lnType">Type of the ln.</param>
        /// <returns></returns>
        public IEnumerable<XElement> GetAllDOs(string lnType)
        {
            // Deferred query over every DataTypeTemplates element. It yields nothing for an
            // unknown lnType, and every LNodeType must have an id.
            return XMLObj.Descendants(XMLObj.Root.Name.Namespace + "DataTypeTemplates").Elements(XMLObj.Root.Name.Namespace + "LNodeType")
                .Where(x => x.Attribute("id").Value.ToString() == lnType).Elements(XMLObj.Root.Name.Namespace + "DO");
        }

        /// <summary>
        /// Gets all RC bs unbuffred.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<XElement> GetAllRCBsUnbuffred()
        {
            // A report control counts as unbuffered when buffered is "false" or absent. Any other
            // text, such as "1", fits neither this list nor GetAllRCBsBuffred and appears only in
            // GetAllRCBs.
            return iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN0").Concat(iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN")).Elements(XMLObj.Root.Name.Namespace + "ReportControl")
                .Where(x => (string)x.Attribute("buffered") == "false" || (string)x.Attribute("buffered") == null);
        }

        /// <summary>
        /// Gets all RC bs buffred.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<XElement> GetAllRCBsBuffred()
        {
            // Only the exact text "true" counts as buffered.
            return iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN0").Concat(iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN")).Elements(XMLObj.Root.Name.Namespace + "ReportControl")
                .Where(x => (string)x.Attribute("buffered") == "true");
        }

        /// <summary>
        /// Gets all RCBs.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<XElement> GetAllRCBs()
        {
            // Control blocks and data sets here are taken only as direct children of LN0 or LN
            // elements, with those under LN0 listed first.
            return iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN0").Concat(iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN")).Elements(XMLObj.Root.Name.Namespace + "ReportControl");
        }

        /// <summary>
        /// Gets all GCBs.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<XElement> GetAllGCBs()
        {
            return iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN0").Concat(iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN")).Elements(XMLObj.Root.Name.Namespace + "GSEControl");
        }

        /// <summary>
        /// Gets all lds.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<XElement> GetAllLDs()
        {
            return iedElem.Descendants(XMLObj.Root.Name.Namespace + "LDevice");
        }

        /// <summary>
        /// Gets all DataSets.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<XElement> GetAllDataSets()
        {
            return iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN0").Concat(iedElem.Descendants(XMLObj.Root.Name.Namespace + "LN")).Elements(XMLObj.Root.Name.Namespace + "DataSet");
        }

        #endregion Query methods

        #region METHODS FR MEASURAND VIEW

        public static string GetLNodeName(XElement lnElem)
        {
            // Concatenates prefix, lnClass and inst, treating missing parts as empty; for example,
            // no prefix, "XCBR" and "1" give "XCBR1". Anything other than LN0 or LN gives an empty
            // string.
            string LNodeName = string.Empty;

            if (lnElem != null)
            {
                string lnType = lnElem.Name.LocalName;
                string prefix;
                string lnClass;
                string inst;
                if (lnType == "LN0" || lnType == "LN")
                {
                    prefix = lnElem.Attribute("prefix") != null ? lnElem.Attribute("prefix").Value : string.Empty;
                    lnClass = lnElem.Attribute("lnClass") != null ? lnElem.Attribute("lnClass").Value : string.Empty;
                    inst = lnElem.Attribute("inst") != null ? lnElem.Attribute("inst").Value : string.Empty;
                    LNodeName = prefix + lnClass + inst;
                }
            }
            return LNodeName;
        }

        public static string GetLNodePath(XElement lnElem)
        {
            // Builds "ldInst/prefix:lnClass:inst", the form GetLNFromPath parses, for example
            // "LD0/:XCBR:1". If the parent is not an LDevice, the LD part is empty and the result
            // is "/:XCBR:1".
            string LNodePath = string.Empty;

            if (lnElem != null)
            {
                string lnType = lnElem.Name.LocalName;
                string prefix;
                string lnClass;
                string inst;
                if (lnType == "LN0" || lnType == "LN")
                {
                    prefix = lnElem.Attribute("prefix") != null ? lnElem.Attribute("prefix").Value : string.Empty;
                    lnClass = lnElem.Attribute("lnClass") != null ? lnElem.Attribute("lnClass").Value : string.Empty;
                    inst = lnElem.Attribute("inst") != null ? lnElem.Attribute("inst").Value : string.Empty;
                    LNodePath = GetLDeviceName(lnElem.Parent) + "/" + (prefix + ":" + lnClass + ":" + inst);
                }
            }
            return LNodePath;
        }

        public static string GetLDeviceName(XElement ldElem)
        {
            // Empty for null, for an element that is not an LDevice, or for a missing inst.
            string LnDeviceName = string.Empty;
            if (ldElem != null && ldElem.Name.LocalName == "LDevice")
            {
                LnDeviceName = ldElem.Attribute("inst") != null ? ldElem.Attribute("inst").Value : string.Empty;
            }
            return LnDeviceName;
        }

        /// <summary>
        /// Gets the type of the do type name from doi.
        /// </summary>
        /// <param name="lnType">Type of the ln.</param>
        /// <param name="doi">The doi.</param>
        /// <param name="sdi">The sdi.</param>
        /// <returns></returns>
        public string GetDOTypeNameFromDOI(string lnType, string doi, string sdi)
        {
            // Follows lnType to its LNodeType, then the DO named doi to its type, and, when sdi is
            // given, that DOType's SDO named sdi to its type. It searches the whole document, not
            // just the cached templates element. Any missing step yields an empty string, but a
            // matched DO or SDO must have a type attribute.
            string doTypeName = string.Empty;
            XElement lnTypeElem = this.XMLObj.Descendants(this.XMLObj.Root.Name.Namespace + "LNodeType")
                .Where(x => x.Attribute("id").Value == lnType).FirstOrDefault();
            if (lnTypeElem != null)
            {
                XElement doElem = lnTypeElem.Elements()
                    .Where(x => x.Name.LocalName == "DO" && x.Attribute("name").Value == doi).FirstOrDefault();
                if (doElem != null)
                {
                    string doTypeNameTmp = doElem.Attribute("type").Value;
                    if (string.IsNullOrEmpty(sdi))
                    {
                        doTypeName = doTypeNameTmp;
                    }
                    else
                    {
                        XElement doTypeElem = this.XMLObj.Descendants(this.XMLObj.Root.Name.Namespace + "DOType")
                            .Where(x => x.Attribute("id").Value == doTypeNameTmp).FirstOrDefault();
                        if (doTypeElem != null)
                        {
                            XElement sdoElem = doTypeElem.Elements()
                                .Where(x => x.Name.LocalName == "SDO" && x.Attribute("name").Value == sdi).FirstOrDefault();
                            if (sdoElem != null)
                            {
                                doTypeName = sdoElem.Attribute("type").Value;
                            }
                        }
                    }
                }
            }
            return doTypeName;
        }

        #endregion

        #region METHODS FR RCB Controller

        public XElement GetGseElement(string GcbName, string LdInst)
        {
            // Uses the first ConnectedAP whose iedName equals this helper's IED name, then the
            // first GSE under it with matching cbName and ldInst. Every ConnectedAP, and every GSE
            // under the chosen one, must carry these attributes; with no matching access point the
            // result is null.
            XElement gse = null;
            XElement connectedAp = this.XMLObj.Descendants(this.XMLObj.Root.Name.Namespace + "ConnectedAP")
                .Where(x => x.Attribute("iedName").Value == this.iedName).FirstOrDefault();
            if (connectedAp != null)
            {
                gse = connectedAp.Descendants(this.XMLObj.Root.Name.Namespace + "GSE")
                    .Where(x => x.Attribute("cbName").Value == GcbName && x.Attribute("ldInst").Value == LdInst).FirstOrDefault();
            }

            return gse;
        }

        /// <summary>
        /// Removes every LNodeType whose id is not the lnType of some LN0 or LN under the first
        /// IED, so LNs of other IEDs do not keep a type alive. Nothing is removed when the document
        /// has no IED.
        /// </summary>
        private static void RemoveUnusedLNodeTypes(XDocument sclDoc)
        {
            XNamespace xmlns = sclDoc.Root.Name.Namespace;
            XElement iedElem = sclDoc.Descendants(xmlns + "IED").FirstOrDefault();
            if (iedElem != null)
            {
                IEnumerable<XAttribute> lnAttributeList = iedElem.Descendants(xmlns + "LN0").Concat(iedElem.Descendants(xmlns + "LN")).Attributes("lnType");
                if (lnAttributeList != null)
                {
                    sclDoc.Descendants(xmlns + "LNodeType").Where(x => !lnAttributeList.Select(y => y.Value).Contains((string)x.Attribute("id"))).Remove();
                }
            }
        }

        private static void RemoveUnusedDOTypes(XDocument sclDoc)
        {
            XNamespace xmlns = sclDoc.Root.Name.Namespace;
            // Keeps the DOTypes named by the type of any DO element, which after the LNodeType
            // pass covers only DOs in the remaining LNodeTypes, plus every DOType reached through
            // SDO chains; all others are removed.
            IEnumerable<string> doTypeNameList = sclDoc.Descendants(xmlns + "DO").Select(x => (string)x.Attribute("type")).Distinct();
            if (doTypeNameList != null)
            {
                List<XElement> doTypeList = sclDoc.Descendants(xmlns + "DOType").Where(x => doTypeNameList.Contains((string)x.Attribute("id"))).ToList();
                List<string> doTypeNames = (from y in doTypeList select y.Attribute("id").Value).ToList();

                List<XElement> sdoList = doTypeList.Descendants(xmlns + "SDO").ToList();
                if (sdoList != null)
                {
                    // The walk extends doTypeNames in place, so the removal below also keeps the
                    // DOTypes reached through SDOs.
                    GetAllDOTypesForSDO(sclDoc, sdoList, doTypeNames);
                }

                sclDoc.Descendants(xmlns + "DOType").Where(x => !doTypeNames.Contains((string)x.Attribute("id"))).Remove();
            }
        }

        private static void GetAllDOTypesForSDO(XDocument sclDoc, List<XElement> sdoList, List<string> doTypeNameList)
        {
            XNamespace xmlns = sclDoc.Root.Name.Namespace;

            if (sdoList != null && sdoList.Count() > 0)
            {
                // Treats sdoList as a work list: takes the first SDO, records the id of the DOType
                // its type names, appends that DOType's SDO children, removes the SDO and recurses
                // until the list is empty. Each call handles one SDO, so the recursion depth
                // equals the number of SDOs processed. Every SDO in the list needs a type
                // attribute.
                XElement sdo = sdoList.ElementAt(0);
                XElement doType = sclDoc.Descendants(xmlns + "DOType").Where(x => x.Name.LocalName == "DOType" && x.Attribute("id").Value == sdo.Attribute("type").Value).FirstOrDefault();
                if (doType != null)
                {
                    string doTypeID = doType.Attribute("id").Value;
                    if (!doTypeNameList.Contains(doTypeID))
                    {
                        doTypeNameList.Add(doTypeID);
                    }

                    IEnumerable<XElement> sdoNode = doType.Elements(doType.Name.Namespace + "SDO");
                    if (sdoNode != null && sdoNode.Count() > 0)
                    {
                        sdoList.AddRange(sdoNode);
                    }
                }

                // remove current childNode to avoid infinite recurcive looping.
                sdoList.Remove(sdo);
                GetAllDOTypesForSDO(sclDoc, sdoList, doTypeNameList);
            }
        }

        private static void RemoveUnusedDAs(XDocument sclDoc)
        {
            XNamespace xmlns = sclDoc.Root.Name.Namespace;
            // Keeps the DATypes named by the type of any DA left after the DOType pass, plus those
            // reached through BDA chains; other DATypes are removed. A DA whose type names an
            // EnumType matches no DAType.
            IEnumerable<string> daElems = sclDoc.Descendants(xmlns + "DA").Where(x => x.Attribute("type") != null).Select(x => x.Attribute("type").Value).Distinct();
            if (daElems != null)
            {
                IEnumerable<XElement> daTypes = sclDoc.Descendants(xmlns + "DAType").Where(x => daElems.Contains(x.Attribute("id").Value));
                if (daTypes != null)
                {
                    List<string> daTypeNameList = (from daTypeElem in daTypes select daTypeElem.Attribute("id").Value).ToList();
                    List<XElement> bdaList = daTypes.Descendants(xmlns + "BDA").ToList();
                    if (bdaList != null)
                    {
                        // The walk extends daTypeNameList in place before the removal below.
                        GetALLDaTypeFromBDA(sclDoc, bdaList, daTypeNameList);
                    }

                    if (daTypeNameList != null)
                    {
                        sclDoc.Descendants(xmlns + "DAType").Where(x => !daTypeNameList.Contains((string)x.Attribute("id"))).Remove();
                    }
                }
            }
        }

        private static void GetALLDaTypeFromBDA(XDocument sclDoc, List<XElement> bdaList, List<string> daTypeNameList)
        {
            XNamespace xmlns = sclDoc.Root.Name.Namespace;

            if (bdaList != null && bdaList.Count() > 0)
            {
                // Work list like GetAllDOTypesForSDO: it takes the first BDA; a typed BDA whose
                // DAType is new adds that id and queues the DAType's BDAs; the BDA is then removed
                // before recursing. A BDA without a type, or whose type matches no DAType, adds
                // nothing.
                XElement bda = bdaList.ElementAt(0);
                if (bda.Attribute("type") != null)
                {
                    string bdaType = bda.Attribute("type").Value;
                    XElement daType = sclDoc.Descendants(xmlns + "DAType").Where(x => x.Attribute("id").Value == bdaType).FirstOrDefault();
                    if (daType != null)
                    {
                        string daTypeID = daType.Attribute("id").Value;
                        // A DAType already in the list has its BDAs queued already, so a type
                        // that refers back to itself is not walked again.
                        if (!daTypeNameList.Contains(daTypeID))
                        {
                            daTypeNameList.Add(daTypeID);

                            List<XElement> bdaNode = daType.Descendants(xmlns + "BDA").ToList();
                            if (bdaNode != null && bdaNode.Count() > 0)
                            {
                                bdaList.AddRange(bdaNode);
                            }
                        }
                    }
                }

                bdaList.Remove(bda);
                GetALLDaTypeFromBDA(sclDoc, bdaList, daTypeNameList);
            }
        }

        private static void RemoveUnusedEnumTypes(XDocument sclDoc)
        {
            XNamespace xmlns = sclDoc.Root.Name.Namespace;
            // Runs last, so DA and BDA entries of removed types no longer keep an EnumType alive.
            // An EnumType stays only if some DA or BDA with bType "Enum" in the templates names
            // it. The document must have a DataTypeTemplates element, and only EnumTypes directly
            // under it are considered.
            XElement dataTypeTemplatesElem = sclDoc.Descendants(xmlns + "DataTypeTemplates").FirstOrDefault();
            IEnumerable<string> enumDAs = dataTypeTemplatesElem.Descendants(xmlns + "DA").Concat(dataTypeTemplatesElem.Descendants(xmlns + "BDA")).Where(x => (string)x.Attribute("bType") == "Enum")
                .Select(x => (string)x.Attribute("type")).Distinct();
            if (enumDAs != null)
            {
                dataTypeTemplatesElem.Elements(xmlns + "EnumType").Where(x => !enumDAs.Contains((string)x.Attribute("id"))).Remove();
            }
        }

        public static void RemoveUnusedDataTypes(XDocument sclDoc)
        {
            // The order matters: each pass counts references only from types the previous pass
            // kept, so a DAType used only by a removed DOType is removed too.
            RemoveUnusedLNodeTypes(sclDoc);
            RemoveUnusedDOTypes(sclDoc);
            RemoveUnusedDAs(sclDoc);
            RemoveUnusedEnumTypes(sclDoc);
        }

        public XElement GetDoType(string doNodeType)
        {
            // Returns the first element at any depth in the cached templates whose id equals
            // doNodeType, whatever its kind, or null.
            return this.dataTypeTemplatesElem.Descendants().ToList()
               .Where(doNode => doNode.Attributes().Any(att => att.Name == "id" && att.Value == doNodeType)).FirstOrDefault();
        }

        #endregion

        #region ocxSCDFileHandler

        /// <summary>
        /// Checks whether [is PB is supported] [the specified ied element].
        /// </summary>
        /// <returns></returns>
        public bool IsPBSupported()
        {
            // Reads the IED's direct Privates. Each must have a type attribute, and more than one
            // Private of the looked-up type throws from SingleOrDefault. Only the exact text
            // "true" gives true; absence gives false.
            XElement pbSupported = GetAllPrivateElements(this.iedElem).Where(x => x.Attribute("type").Value == "FennoZa-PBSupported").SingleOrDefault();
            return pbSupported?.Value == "true";
        }
        #endregion

        #endregion Methods
    }
}

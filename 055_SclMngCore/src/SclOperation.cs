/*
 * Static helpers that change an XElement tree and write one NLog trace line per change. Each line
 * is tagged with a change-set name, an operation kind, an operation number and the node's absolute
 * path built by GetAbsoluteXPath. IndexPosition gives each path step either no predicate, a
 * 1-based position or an attribute key, which keeps SCL paths readable. Paths of nodes leaving the
 * tree are taken before the change and paths of added nodes after it, so each logged path points
 * at where the node was or now is.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using NLog;

namespace SclMng.Core
{
    public static class SclOperation
    {
        static Logger logger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Builds one step per ancestor from the root down, then one for element. Example: with a
        /// default namespace, a root SCL holding a single IED gives "/SCL/IED". With two IEDs and
        /// the first named A, it gives "/SCL/IED[N=A]", where N is the name attribute constant.
        /// </summary>
        public static string GetAbsoluteXPath(this XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            Func<XElement, string> relativeXPath = e =>
            {
                String key;
                int index = e.IndexPosition(out key);
                var name = e.Name.Namespace.NamespaceName;

                String localname;

                // Namespaced names use the prefix declared in scope; a namespace bound only as the
                // default has no prefix, so the bare local name is used.
                if (string.IsNullOrEmpty(name))
                {
                    localname=e.Name.LocalName;
                }
                else
                {
                    var prefix = e.GetPrefixOfNamespace(e.Name.Namespace);
                    if(prefix != null)
                    { 
                        localname = prefix  + ":"+ e.Name.LocalName;
                    }
                    else
                    {
                        localname = e.Name.LocalName;
                    }
                }

                String ret = null;
                // Root steps and steps for the only child of that name carry no predicate.
                if ((index == -1) || (index == -2))
                {
                    ret = "/" + localname;
                }
                else if (key == null)
                {
                    ret = String.Format("/{0}[{1}]", localname, index.ToString());
                }
                else
                {
                    ret = String.Format("/{0}[{1}]", localname, key);
                } 

                return ret;

            };

            return string.Concat(
                element.Ancestors().Select(e => relativeXPath(e)).Reverse().ToArray()) + relativeXPath(element);
        }

        /// <summary>
        /// Returns -1 for a root and -2 when no sibling shares the name; otherwise it returns the
        /// 1-based position among same-named siblings. The key is then set from the first match
        /// among name; type; apName without iedName; cbName; iedName with apName. It stays null if
        /// none applies. Example: the second of three siblings with none of these attributes
        /// returns 2 with a null key.
        /// </summary>
        public static int IndexPosition(this XElement element, out String key)
        {
            key = null;
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            if (element.Parent == null)
            {
                return -1;
            }
            if (element.Parent.Elements(element.Name).Count() == 1)
            {
                return -2;
            }

            int i = 1;
            foreach (XElement sibling in element.Parent.Elements(element.Name))
            {

                if (sibling == element)
                {
                    if (sibling.Attributes(SclDef.SCL_A_name).Count() > 0)
                    {
                        key = String.Format("{0}={1}", SclDef.SCL_A_name, sibling.Attributes(SclDef.SCL_A_name).First().Value);
                    }
                    else if (sibling.Attributes(SclDef.SCL_A_type).Count() > 0)
                    {
                        key = String.Format("{0}={1}", SclDef.SCL_A_type, sibling.Attributes(SclDef.SCL_A_type).First().Value);
                    }
                    else if ((sibling.Attributes(SclDef.SCL_A_apName).Count() > 0) && (sibling.Attributes(SclDef.SCL_A_iedName).Count() == 0))
                    {
                        key = String.Format("{0}={1}", SclDef.SCL_A_apName, sibling.Attributes(SclDef.SCL_A_apName).First().Value);
                    }
                    else if (sibling.Attributes(SclDef.SCL_A_cbName).Count() > 0)
                    {
                        key = String.Format("{0}={1}", SclDef.SCL_A_cbName, sibling.Attributes(SclDef.SCL_A_cbName).First().Value);
                    }
                    else if ((sibling.Attributes(SclDef.SCL_A_iedName).Count() > 0) && (sibling.Attributes(SclDef.SCL_A_apName).Count() > 0))
                    {
                        // Composite key for elements carrying both iedName and apName when no
                        // earlier attribute matched.
                        key = String.Format("{0}={1}&&{2}={3}", SclDef.SCL_A_iedName, sibling.Attributes(SclDef.SCL_A_iedName).First().Value,
                            SclDef.SCL_A_apName, sibling.Attributes(SclDef.SCL_A_apName).First().Value);
                    }
                    break;
                }
                i++;
            }
            return i;
        }


        /// <summary>
        /// Removing an absent attribute logs nothing; the trace line puts the path and the old
        /// value before the attribute name.
        /// </summary>
        public static void ARemove(XElement self, String OpName, int OpNo, XName attrname)
        {
            String xpath = self.GetAbsoluteXPath();
            XAttribute xa = self.Attribute(attrname);
 
            if (xa != null)

            {
                String oldvalue = xa.Value;
                xa.Remove();
                logger.Trace("{0}:{1}:{2}:{4}:{5}:{3}", OpName, "ARemove", OpNo, attrname, xpath, oldvalue);
            }

        }

        /// <summary>
        /// Writing the same value is a no-op and logs nothing. A new attribute logs AAdd, and an
        /// existing one logs AChange with the new and old values. SetAttributeValue removes the
        /// attribute when newvalue is null.
        /// </summary>
        public static void AAddOrChange(this XElement self, String OpName, int OpNo, XName attrname, String newvalue)
        {
            String xpath = self.GetAbsoluteXPath();
            XAttribute xa = self.Attribute(attrname);
            Boolean changeIt = true;

            if ((xa != null) && (xa.Value == newvalue))
            {
                changeIt = false;
            }

            if (changeIt)
            {
                if (xa == null)
                {
                    logger.Trace("{0}:{1}:{2}:{4}:{5}::{3}", OpName, "AAdd", OpNo, xpath, attrname, newvalue);
                }
                else
                {
                    String oldvalue = xa.Value;
                    logger.Trace("{0}:{1}:{2}:{4}:{5}:{6}:{3}", OpName, "AChange", OpNo, xpath, attrname, newvalue, oldvalue);
                }
                self.SetAttributeValue(attrname, newvalue);
            }

        }

        // will remove Nodes and Attributes
        public static void ERemoveNodes(XElement self, String OpName, int OpNo)
        {
            // The path is taken first; RemoveNodes then clears the child nodes of self.
            String xpath = self.GetAbsoluteXPath();
            self.RemoveNodes();
            logger.Trace("{0}:{1}:{2}::::{3}", OpName, "ERemoveNodes", OpNo, xpath);
        }

        /// <summary>
        /// Does nothing and logs nothing when father is null. Self's path is computed after adding,
        /// so it shows the new position.
        /// </summary>
        public static void EAdd(XElement self, String OpName, int OpNo, XElement father)
        {
            String fatherPath = String.Empty;

            if (father != null)
            {
                fatherPath = father.GetAbsoluteXPath();
                father.Add(self);
                logger.Trace("{0}:{1}:{2}:{3}:::{4}", OpName, "EAdd", OpNo, fatherPath, self.GetAbsoluteXPath());
            }

        }

        public static void EAddFirst(XElement self, String OpName, int OpNo, XElement father)
        {
            String fatherPath = String.Empty;

            if (father != null)
            {
                fatherPath = father.GetAbsoluteXPath();
                father.AddFirst(self);
                logger.Trace("{0}:{1}:{2}:{3}:::{4}", OpName, "EAddFirst", OpNo, fatherPath, self.GetAbsoluteXPath());
            }

        }

        /// <summary>
        /// Unlike EAdd there is no null check here: after must be non-null and must have a parent
        /// for AddAfterSelf.
        /// </summary>
        public static void EAddAfter(XElement self, String OpName, int OpNo, XElement after)
        {
            String afterPath = after.GetAbsoluteXPath();
            after.AddAfterSelf(self);
            logger.Trace("{0}:{1}:{2}:{3}:::{4}", OpName, "EAddAfter", OpNo, afterPath, self.GetAbsoluteXPath());

        }

        public static void EAddBefore(XElement self, String OpName, int OpNo, XElement before)
        {
            String beforePath = before.GetAbsoluteXPath();
            before.AddBeforeSelf(self);
            logger.Trace("{0}:{1}:{2}:{3}:::{4}", OpName, "EAddBefore", OpNo, beforePath, self.GetAbsoluteXPath());

        }

        /// <summary>
        /// Compares the whole text value first, and equal values are neither changed nor logged.
        /// Setting Value replaces all child nodes with the text.
        /// </summary>
        public static void EChange(XElement self, String OpName, int OpNo, String newvalue)
        {
            String oldvalue = self.Value;
            if (!newvalue.Equals(oldvalue))
            {
                String xpath = self.GetAbsoluteXPath();
                self.Value = newvalue;
                logger.Trace("{0}:{1}:{2}:{4}:{5}::{3}", OpName, "EChange", OpNo, xpath, newvalue, oldvalue);
            }
        }

        /// <summary>
        /// A detached element is left alone and not logged. The path is taken before removal
        /// because the ancestors are gone afterwards.
        /// </summary>
        public static void ERemove(this XElement self, String OpName, int OpNo)
        {
            String pos = self.GetAbsoluteXPath();
            if (self.Parent != null)
            {
                self.Remove();
                logger.Trace("{0}:{1}:{2}::::{3}", OpName, "ERemove", OpNo, pos);
            }
        }
    }
}
